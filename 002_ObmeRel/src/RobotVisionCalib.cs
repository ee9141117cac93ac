namespace ObmeRel
{
    public class RobotVisionCalib
    {
        private int _iNumPts;

        private double[] dGoodAngle0Vector;

        private double[] dGoodAngle90Vector;

        public unsafe void* _oCamImage;

        public double[,] dImagePts;

        public double[,] dRobotPts;

        public double[] dAngle0Vector;

        public double[] dAngle90Vector;

        public double RMS;

        public double MaxError;

        public double RmsA;

        public double MaxErrorA;

        public double[,] VisionToRobotTrans;

        public double[,] RobotToVisionTrans;

        private void vsTrans4x2(double[,] dTrans, double[] dPoint, ref double[] dTPoint)
        {
            double dX = dPoint[0];
            double dY = dPoint[1];
            double dZ = dPoint[2];
            dTPoint[0] = dTrans[0, 0] * dX + dTrans[0, 1] * dY + dTrans[0, 2] * dZ + dTrans[0, 3];
            dTPoint[1] = dTrans[1, 0] * dX + dTrans[1, 1] * dY + dTrans[1, 2] * dZ + dTrans[1, 3];
            dTPoint[2] = 0.0;
        }

        private void vsTrans4x3(double[,] dTrans, double[] dPoint, ref double[] dTPoint)
        {
            double dX = dPoint[0];
            double dY = dPoint[1];
            dTPoint[0] = dTrans[0, 0] * dX + dTrans[0, 1] * dY + dTrans[0, 3];
            dTPoint[1] = dTrans[1, 0] * dX + dTrans[1, 1] * dY + dTrans[1, 3];
            dTPoint[2] = dTrans[2, 0] * dX + dTrans[2, 1] * dY + dTrans[2, 3];
        }

        public int TransPt(double[,] dTrans, double[] dInPoint, ref double[] dOutPoint)
        {
            if (dTrans == RobotToVisionTrans)
            {
                vsTrans4x2(dTrans, dInPoint, ref dOutPoint);
            }
            else
            {
                if (dTrans != VisionToRobotTrans)
                {
                    return -1;
                }
                vsTrans4x3(dTrans, dInPoint, ref dOutPoint);
            }
            return 0;
        }
    }
}
