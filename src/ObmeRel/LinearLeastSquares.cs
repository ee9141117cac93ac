/*
 * Fits a line to points in managed code with no native block. The caller fills dPoints, sets
 * dNominalAngle and lNumPoints, calls Fit, and reads the found values.
 */
namespace ObmeRel
{
    using System;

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
            // Starts at capacity; lower it when fewer rows are filled.
            this.lNumPoints = lNumMaxPoints;
            this.dPoints = new double[lNumMaxPoints, 2];
            this.dFoundPoint = new double[2];
        }

        /// <summary>
        /// Fits a straight line to the first lNumPoints points by least perpendicular distances: the line runs through
        /// their centroid, at the angle (of the two directions of the line, the one nearer dNominalAngle) that
        /// minimises the squared distances. Returns 0, or -1 when the points do not fix a line.
        /// </summary>
        public int Fit()
        {
            int n = this.lNumPoints;
            // Fewer than two points, or more than the array holds, cannot be fitted. On every -1
            // return the found values keep their old contents.
            if (n < 2 || n > this._lNumMaxPoints)
            {
                return -1;
            }
            double meanX = 0.0;
            double meanY = 0.0;
            for (int i = 0; i < n; i++)
            {
                meanX += this.dPoints[i, 0];
                meanY += this.dPoints[i, 1];
            }
            meanX /= n;
            meanY /= n;
            double sxx = 0.0;
            double syy = 0.0;
            double sxy = 0.0;
            for (int i = 0; i < n; i++)
            {
                double dx = this.dPoints[i, 0] - meanX;
                double dy = this.dPoints[i, 1] - meanY;
                sxx += dx * dx;
                syy += dy * dy;
                sxy += dx * dy;
            }
            // All the points coincide, so no direction exists.
            if (sxx + syy == 0.0)
            {
                return -1;
            }
            // Gives the principal-axis angle in degrees. For points (0,0), (1,1), (2,2), the
            // centroid is (1,1) and sxx = syy = sxy = 2. Then atan2(4, 0) is 90, so the angle is
            // 45.
            double angle = 0.5 * Math.Atan2(2.0 * sxy, sxx - syy) * 180.0 / Math.PI;
            // Brings the angle into (dNominalAngle - 90, dNominalAngle + 90]. With a nominal of
            // 180, an angle of 45 becomes 225.
            while (angle - this.dNominalAngle > 90.0)
            {
                angle -= 180.0;
            }
            while (angle - this.dNominalAngle <= -90.0)
            {
                angle += 180.0;
            }
            // A unit normal to the line, so each dev is a perpendicular distance.
            double nx = -Math.Sin(angle * Math.PI / 180.0);
            double ny = Math.Cos(angle * Math.PI / 180.0);
            double sumSq = 0.0;
            double maxDev = 0.0;
            for (int i = 0; i < n; i++)
            {
                double dev = Math.Abs((this.dPoints[i, 0] - meanX) * nx + (this.dPoints[i, 1] - meanY) * ny);
                sumSq += dev * dev;
                maxDev = Math.Max(maxDev, dev);
            }
            this.dFoundPoint[0] = meanX;
            this.dFoundPoint[1] = meanY;
            this.dFoundAngle = angle;
            // Divides by n; the three collinear points above give an RMS of 0.
            this.dFoundRMS = Math.Sqrt(sumSq / n);
            this.dFoundMaxDev = maxDev;
            return 0;
        }
    }
}
