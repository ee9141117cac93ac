namespace ObmeRel
{
    public class LinearLeastSquares
    {
        private int _lNumMaxPoints;

        public int lNumPoints;

        public double[,] dPoints;

        public double dNominalAngle;

        public double[] dFoundPoint;

        public double dFoundAngle;

        public double dFoundRMS;

        public double dFoundMaxDev;

        public LinearLeastSquares(int lNumMaxPoints)
        {
            this._lNumMaxPoints = lNumMaxPoints;
            this.lNumPoints = lNumMaxPoints;
            this.dPoints = new double[lNumMaxPoints, 2];
            this.dFoundPoint = new double[2];
        }
    }
}
