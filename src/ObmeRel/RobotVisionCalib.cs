/*
 * Fits affine maps between vision image points and robot points in managed code, then uses them to
 * move points and directions between the two spaces. Callers fill dImagePts and dRobotPts and call
 * DoIt. DoIt builds VisionToRobotTrans and RobotToVisionTrans, their error figures and the unit
 * axis vectors, and TransPt and TransLoc depend on those results. TransPt and TransLoc pick the
 * map by reference identity with the stored matrices. A copied matrix is therefore rejected by
 * TransPt, even with equal contents.
 */
namespace ObmeRel
{
    using System;

    public class RobotVisionCalib
    {
        /// <summary>
        /// Row count DoIt uses. The point arrays are sized to it at construction.
        /// </summary>
        private int _iNumPts;

        /// <summary>
        /// Unit-length copies of dAngle0Vector and dAngle90Vector, or all zeros when a vector has
        /// zero length. TransLoc builds robot directions from these.
        /// </summary>
        private double[] dGoodAngle0Vector;

        private double[] dGoodAngle90Vector;

        public unsafe void* _oCamImage;

        /// <summary>
        /// Row i holds vision x and y. The same row of dRobotPts holds the matching robot x, y and
        /// z.
        /// </summary>
        public double[,] dImagePts;

        public double[,] dRobotPts;

        public double[] dAngle0Vector;

        public double[] dAngle90Vector;

        /// <summary>
        /// RMS and MaxError measure the vision-to-robot fit in robot units. RmsA and MaxErrorA
        /// measure the reverse fit in vision units.
        /// </summary>
        public double RMS;

        public double MaxError;

        public double RmsA;

        public double MaxErrorA;

        /// <summary>
        /// 4×4 affine matrices. Column 2 of VisionToRobotTrans stays 0 because vision points carry
        /// no z.
        /// </summary>
        public double[,] VisionToRobotTrans;

        public double[,] RobotToVisionTrans;

        public unsafe RobotVisionCalib(long oCamImage, int iNumPts)
        {
            _oCamImage = (void*)oCamImage;
            _iNumPts = iNumPts;
            dImagePts = new double[iNumPts, 2];
            dRobotPts = new double[iNumPts, 3];
            dAngle0Vector = new double[3];
            dAngle90Vector = new double[3];
            dGoodAngle0Vector = new double[3];
            dGoodAngle90Vector = new double[3];
            VisionToRobotTrans = new double[4, 4];
            RobotToVisionTrans = new double[4, 4];
        }

        /// <summary>
        /// Least squares of y ~ sum(a[k] * x[k]) over the rows. When the inputs are dependent (all points in one
        /// plane, say) a tiny ridge keeps it solvable, giving the smallest coefficients that fit.
        /// </summary>
        private static double[] FitLinear(double[][] x, double[] y)
        {
            // x must have at least one row. Its row length sets the number of unknowns.
            int m = x[0].Length;
            // Augmented normal-equation matrix: XᵀX in the first m columns and Xᵀy in the last.
            double[,] normal = new double[m, m + 1];
            double trace = 0.0;
            for (int r = 0; r < x.Length; r++)
            {
                for (int i = 0; i < m; i++)
                {
                    for (int j = 0; j < m; j++)
                    {
                        normal[i, j] += x[r][i] * x[r][j];
                    }
                    normal[i, m] += x[r][i] * y[r];
                }
            }
            // The trace scales both the ridge and the singularity test, so both follow the data's
            // magnitude rather than a fixed absolute size.
            for (int i = 0; i < m; i++)
            {
                trace += normal[i, i];
            }
            // The first pass uses no ridge. If it is singular, a second pass adds 1e-9 of the mean
            // diagonal entry, and if that also fails, null is returned. For example, trace 3e6
            // with m 3 gives a ridge of 1e-3.
            for (double ridge = 0.0; ; ridge = 1e-9 * trace / m)
            {
                // Each pass eliminates on a fresh copy, so the ridge is always added to the
                // untouched normal matrix.
                double[,] a = (double[,])normal.Clone();
                for (int i = 0; i < m; i++)
                {
                    a[i, i] += ridge;
                }
                bool singular = false;
                // Gauss-Jordan elimination with partial pivoting. The row with the largest entry
                // in column c is swapped up, then column c is cleared from all other rows.
                for (int c = 0; c < m && !singular; c++)
                {
                    int p = c;
                    for (int r = c + 1; r < m; r++)
                    {
                        if (Math.Abs(a[r, c]) > Math.Abs(a[p, c]))
                        {
                            p = r;
                        }
                    }
                    for (int k = 0; k <= m; k++)
                    {
                        double t = a[c, k];
                        a[c, k] = a[p, k];
                        a[p, k] = t;
                    }
                    // A pivot no larger than 1e-12 of the trace counts as singular and ends this
                    // pass early.
                    singular = Math.Abs(a[c, c]) <= 1e-12 * trace;
                    for (int r = 0; r < m && !singular; r++)
                    {
                        if (r != c)
                        {
                            double f = a[r, c] / a[c, c];
                            for (int k = c; k <= m; k++)
                            {
                                a[r, k] -= f * a[c, k];
                            }
                        }
                    }
                }
                if (!singular)
                {
                    double[] result = new double[m];
                    for (int i = 0; i < m; i++)
                    {
                        // After Gauss-Jordan only the diagonal remains, so each unknown is its
                        // right-hand side divided by its pivot.
                        result[i] = a[i, m] / a[i, i];
                    }
                    return result;
                }
                // A trace of 0 means every input is zero, where no ridge can help. A failed ridged
                // pass also ends the loop.
                if (ridge > 0.0 || trace == 0.0)
                {
                    return null;
                }
            }
        }

        /// <summary>
        /// Fits the vision-to-robot transform (robot x, y, z from vision x, y) and the robot-to-vision one (vision
        /// x, y from robot x, y, z) to the point pairs, with their RMS and largest errors. Returns 0, or -1 when
        /// there are too few points.
        /// </summary>
        public int DoIt()
        {
            int n = _iNumPts;
            // With fewer than four pairs, -1 is returned before any matrix or error field is
            // touched.
            if (n < 4)
            {
                return -1;
            }
            double[][] vision = new double[n][];
            double[][] robot = new double[n][];
            for (int i = 0; i < n; i++)
            {
                // A trailing 1 adds a constant term, so each fit also yields an offset. Vision
                // rows give three coefficients and robot rows four.
                vision[i] = new double[] { dImagePts[i, 0], dImagePts[i, 1], 1.0 };
                robot[i] = new double[] { dRobotPts[i, 0], dRobotPts[i, 1], dRobotPts[i, 2], 1.0 };
            }
            // Cleared so entries the fits never set are 0. These include row 3 and column 2 of
            // VisionToRobotTrans.
            Array.Clear(VisionToRobotTrans, 0, 16);
            Array.Clear(RobotToVisionTrans, 0, 16);
            for (int r = 0; r < 3; r++)
            {
                double[] target = new double[n];
                for (int i = 0; i < n; i++)
                {
                    target[i] = dRobotPts[i, r];
                }
                // One fit per robot axis. a[2] is the offset and goes to column 3, the translation
                // column.
                double[] a = FitLinear(vision, target);
                if (a == null)
                {
                    // On a failed fit, -1 is returned with the matrices partly filled and the
                    // error fields unchanged.
                    return -1;
                }
                VisionToRobotTrans[r, 0] = a[0];
                VisionToRobotTrans[r, 1] = a[1];
                VisionToRobotTrans[r, 3] = a[2];
            }
            for (int r = 0; r < 2; r++)
            {
                double[] target = new double[n];
                for (int i = 0; i < n; i++)
                {
                    target[i] = dImagePts[i, r];
                }
                // Each vision axis is fitted from robot x, y, z and 1, which fills a whole row of
                // four coefficients.
                double[] b = FitLinear(robot, target);
                if (b == null)
                {
                    return -1;
                }
                for (int k = 0; k < 4; k++)
                {
                    RobotToVisionTrans[r, k] = b[k];
                }
            }
            // Setting [3,3] to 1 completes both as homogeneous 4×4 matrices.
            VisionToRobotTrans[3, 3] = 1.0;
            RobotToVisionTrans[3, 3] = 1.0;
            double sum = 0.0;
            double sumA = 0.0;
            MaxError = 0.0;
            MaxErrorA = 0.0;
            double[] output = new double[3];
            for (int i = 0; i < n; i++)
            {
                // vision[i] has three entries, of which vsTrans4x3 reads only the first two.
                vsTrans4x3(VisionToRobotTrans, vision[i], ref output);
                // Residual per pair. For example, a prediction off by 3 in x and 4 in y gives e =
                // 5 and adds 25 to sum.
                double e = Math.Sqrt(Math.Pow(output[0] - robot[i][0], 2) + Math.Pow(output[1] - robot[i][1], 2) + Math.Pow(output[2] - robot[i][2], 2));
                sum += e * e;
                MaxError = Math.Max(MaxError, e);
                vsTrans4x2(RobotToVisionTrans, robot[i], ref output);
                double eA = Math.Sqrt(Math.Pow(output[0] - vision[i][0], 2) + Math.Pow(output[1] - vision[i][1], 2));
                sumA += eA * eA;
                MaxErrorA = Math.Max(MaxErrorA, eA);
            }
            // Both RMS values divide by the full pair count n.
            RMS = Math.Sqrt(sum / n);
            RmsA = Math.Sqrt(sumA / n);
            // Columns 0 and 1 of the vision-to-robot matrix are the robot-space directions of the
            // vision x and y axes, scaled by the unit ratio between the spaces.
            for (int r = 0; r < 3; r++)
            {
                dAngle0Vector[r] = VisionToRobotTrans[r, 0];
                dAngle90Vector[r] = VisionToRobotTrans[r, 1];
            }
            double len0 = Math.Sqrt(dAngle0Vector[0] * dAngle0Vector[0] + dAngle0Vector[1] * dAngle0Vector[1] + dAngle0Vector[2] * dAngle0Vector[2]);
            double len90 = Math.Sqrt(dAngle90Vector[0] * dAngle90Vector[0] + dAngle90Vector[1] * dAngle90Vector[1] + dAngle90Vector[2] * dAngle90Vector[2]);
            for (int r = 0; r < 3; r++)
            {
                // A zero-length axis, as when all vision points share one x, leaves a zero vector
                // rather than dividing by zero.
                dGoodAngle0Vector[r] = (len0 > 0.0) ? dAngle0Vector[r] / len0 : 0.0;
                dGoodAngle90Vector[r] = (len90 > 0.0) ? dAngle90Vector[r] / len90 : 0.0;
            }
            return 0;
        }

        /// <summary>
        /// Transforms a location and an angle between vision and robot space. Vision angle a (degrees) is the
        /// direction cos(a) * (vision x axis) + sin(a) * (vision y axis); in robot space it is given as yaw and
        /// pitch (dAngles[0], dAngles[1]; dAngles[2], the roll, stays 0).
        /// </summary>
        public int TransLoc(double[,] dTrans, double[] dInLoc, double[] dInAngles, double[] dOutLoc, double[] dOutAngles)
        {
            // dOutLoc is written through TransPt. A matrix that is neither stored transform
            // returns -1 before any angle is touched.
            if (TransPt(dTrans, dInLoc, ref dOutLoc) != 0)
            {
                return -1;
            }
            double toRad = Math.PI / 180.0;
            // Reference comparison. TransPt has already rejected any other matrix, so the else
            // branch only ever sees RobotToVisionTrans.
            if (dTrans == VisionToRobotTrans)
            {
                double c = Math.Cos(dInAngles[0] * toRad);
                double s = Math.Sin(dInAngles[0] * toRad);
                // For example, a = 90 gives c = 0 and s = 1, so the direction is exactly the unit
                // robot vector of the vision y axis.
                double dx = c * dGoodAngle0Vector[0] + s * dGoodAngle90Vector[0];
                double dy = c * dGoodAngle0Vector[1] + s * dGoodAngle90Vector[1];
                double dz = c * dGoodAngle0Vector[2] + s * dGoodAngle90Vector[2];
                // Yaw is the heading in robot x-y, and pitch is the elevation above that plane.
                // Both are converted back to degrees.
                dOutAngles[0] = Math.Atan2(dy, dx) / toRad;
                dOutAngles[1] = Math.Atan2(dz, Math.Sqrt(dx * dx + dy * dy)) / toRad;
                dOutAngles[2] = 0.0;
            }
            else
            {
                // Yaw and pitch build a unit robot direction. The matrix's linear part maps it to
                // vision x and y, without the translation since this is a direction, and the
                // vision angle is the atan2 of the result.
                double yaw = dInAngles[0] * toRad;
                double pitch = dInAngles[1] * toRad;
                double[] d = { Math.Cos(pitch) * Math.Cos(yaw), Math.Cos(pitch) * Math.Sin(yaw), Math.Sin(pitch) };
                double vx = dTrans[0, 0] * d[0] + dTrans[0, 1] * d[1] + dTrans[0, 2] * d[2];
                double vy = dTrans[1, 0] * d[0] + dTrans[1, 1] * d[1] + dTrans[1, 2] * d[2];
                dOutAngles[0] = Math.Atan2(vy, vx) / toRad;
                dOutAngles[1] = 0.0;
                dOutAngles[2] = 0.0;
            }
            return 0;
        }

        /// <summary>
        /// Applies the top two rows of a 4×4 matrix to a 3-D point and sets the output z to 0.
        /// dPoint needs at least three entries.
        /// </summary>
        private void vsTrans4x2(double[,] dTrans, double[] dPoint, ref double[] dTPoint)
        {
            double dX = dPoint[0];
            double dY = dPoint[1];
            double dZ = dPoint[2];
            dTPoint[0] = dTrans[0, 0] * dX + dTrans[0, 1] * dY + dTrans[0, 2] * dZ + dTrans[0, 3];
            dTPoint[1] = dTrans[1, 0] * dX + dTrans[1, 1] * dY + dTrans[1, 2] * dZ + dTrans[1, 3];
            dTPoint[2] = 0.0;
        }

        /// <summary>
        /// Applies the top three rows to a 2-D point, skipping column 2 because the input has no z.
        /// Only dPoint[0] and dPoint[1] are read.
        /// </summary>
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
            // Picks the map by reference, not by contents. For any matrix other than the two
            // stored ones, dOutPoint is left unchanged and -1 returned.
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
