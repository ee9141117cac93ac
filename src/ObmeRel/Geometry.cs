/*
 * Passes points, lines and circles held in managed arrays to native geometry routines. Each method
 * pins its array arguments, passes their addresses and returns the native result unchanged.
 * Two-dimensional arrays are pinned as one contiguous block, so they reach native code as their
 * elements in row-major order.
 */
namespace ObmeRel
{
    using System;

    public class Geometry
    {
        /// <summary>
        /// Takes running sums rather than the samples themselves, so callers can accumulate over
        /// many values in one pass and call this once.
        /// </summary>
        public double StandardDeviation(double dSum, double dSumSq, int iNumSamples)
        {
            double result = Module1.vsStandardDeviation(dSum, dSumSq, iNumSamples);
            GC.KeepAlive(this);
            return result;
        }

        public unsafe double PointPointDist(double[] dPointA, double[] dPointB)
        {
            double result;
            // Both points are pinned only for the call. Their lengths are not checked here.
            fixed (double* a = dPointA, b = dPointB)
            {
                result = Module1.vsPointPointDist(a, b);
            }
            GC.KeepAlive(this);
            return result;
        }

        public unsafe int PointLine(double[] dPoint, double[,] dLine, double[] dResult)
        {
            int result;
            // dLine is pinned as a whole row-major block, and dResult is pinned for the native
            // call to fill.
            fixed (double* point = dPoint, line = dLine, found = dResult)
            {
                result = Module1.vsPointLine(point, line, found);
            }
            GC.KeepAlive(this);
            return result;
        }

        public unsafe int LineLineIntersect(double[,] dLineA, double[,] dLineB, double[] dResult)
        {
            int result;
            // Both lines are pinned as row-major blocks. The native code receives only their
            // addresses, not their dimensions.
            fixed (double* a = dLineA, b = dLineB, found = dResult)
            {
                result = Module1.vsLineLineIntersect(a, b, found);
            }
            GC.KeepAlive(this);
            return result;
        }

        public unsafe int ThreeDLineLineIntersect(double[,] dLineA, double[,] dLineB, double[] dResult)
        {
            int result;
            // Same pattern as LineLineIntersect. Only the native function named differs.
            fixed (double* a = dLineA, b = dLineB, found = dResult)
            {
                result = Module1.vsThreeDLineLineIntersect(a, b, found);
            }
            GC.KeepAlive(this);
            return result;
        }

        public unsafe int EquiDistTo3Points(double[] dPointA, double[] dPointB, double[] dPointC, double[] dResult)
        {
            int result;
            // Four arrays are pinned together in one fixed statement, and all are released when it
            // ends.
            fixed (double* a = dPointA, b = dPointB, c = dPointC, found = dResult)
            {
                result = Module1.vsEquiDistTo3Points(a, b, c, found);
            }
            GC.KeepAlive(this);
            return result;
        }

        public unsafe int LineCircleIntersect(double[,] dLine, double[] dCenter, double dRadius, double[,] dResult)
        {
            int result;
            // The radius travels by value. The centre and the two-dimensional result are pinned.
            fixed (double* line = dLine, center = dCenter, found = dResult)
            {
                result = Module1.vsLineCircleIntersect(line, center, dRadius, found);
            }
            GC.KeepAlive(this);
            return result;
        }

        public unsafe int CircleCircleIntersect(double[] dCenterA, double dRadiusA, double[] dCenterB, double dRadiusB, double[,] dResult)
        {
            int result;
            // Each circle's centre is pinned and its radius passed by value. The results fill
            // dResult in row-major order.
            fixed (double* a = dCenterA, b = dCenterB, found = dResult)
            {
                result = Module1.vsCircleCircleIntersect(a, dRadiusA, b, dRadiusB, found);
            }
            GC.KeepAlive(this);
            return result;
        }
    }
}
