namespace ObmeRel
{
    using System;

    public class Geometry
    {
        public double StandardDeviation(double dSum, double dSumSq, int iNumSamples)
        {
            double result = Module1.vsStandardDeviation(dSum, dSumSq, iNumSamples);
            GC.KeepAlive(this);
            return result;
        }
    }
}
