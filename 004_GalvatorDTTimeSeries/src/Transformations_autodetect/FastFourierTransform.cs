/*
 * Computes the discrete Fourier transform of a real series zero-padded to twice the spectrum size,
 * then derives the power in each frequency bin across the band for a given period range. Spectrum
 * returns every bin's share of band power, and SpectrumPeak returns only the largest share and its
 * bin. AutoTransformer uses the first for the observed data and the second for each shuffled copy.
 */
using System;

namespace Galvator.DT.TimeSeries.Transformations_autodetect
{
    /// <summary>
    /// This class performs the Fast Fourier Transform on a time-series.
    /// </summary>
    static class FastFourierTransform
    {
        /// <summary>
        /// This method calculates the FFT of the time series.
        /// </summary>
        public static void FFT(double[] p_InputData, int p_SpectrumSize, out double[] REX, out double[] IMX)
        {
            // The transform length is 2·p_SpectrumSize, which must be a power of two for the
            // bit-reversal and butterfly loops. Input longer than that makes Array.Copy throw;
            // shorter input is padded with zeros.
            var ldim = 2 * p_SpectrumSize;
            REX = new double[ldim];
            IMX = new double[ldim];
            Array.Copy(p_InputData, REX, p_InputData.Length);

            // Rearrange the data.
            double tempreal;
            double tempimag;
            // Reorders the elements into bit-reversed index order in place; i tracks the reversed
            // counterpart of j, and each pair is swapped once, when j < i.
            for (int j = 1, i = ldim / 2; j <= ldim - 2; j++)
            {
                if (j < i)
                {
                    tempreal = REX[i];
                    REX[i] = REX[j];
                    REX[j] = tempreal;
                    tempimag = IMX[i];
                    IMX[i] = IMX[j];
                    IMX[j] = tempimag;
                }

                var k = ldim / 2;
                while (k <= i)
                {
                    i -= k;
                    k /= 2;
                }

                i += k;
            }

            // Calculate the FFT:
            for (int l = 2; l <= ldim; l *= 2)
            {
                // The butterfly stages use block sizes 2, 4, …, ldim, with lstep as half a block.
                // The twiddle factor (c, s) starts at 1 and rotates by −π/lstep per step n, which
                // is the forward-transform sign.
                var lstep = l / 2;
                double c = 1;
                double s = 0;
                double thetapfac = Math.Cos(Math.PI / lstep);
                double thetaqfac = -Math.Sin(Math.PI / lstep);
                for (int n = 0; n < lstep; n++)
                {
                    for (var m = n; m <= ldim - 1; m += l)
                    {
                        var mlstep = m + lstep;
                        tempreal = REX[mlstep] * c - IMX[mlstep] * s;
                        tempimag = REX[mlstep] * s + IMX[mlstep] * c;
                        REX[mlstep] = REX[m] - tempreal;
                        REX[m] = REX[m] + tempreal;
                        IMX[mlstep] = IMX[m] - tempimag;
                        IMX[m] = IMX[m] + tempimag;
                    }

                    // Rotates (c, s) by the fixed step using the angle-addition formulas, instead
                    // of calling Cos and Sin for every n.
                    tempreal = c;
                    c = tempreal * thetapfac - s * thetaqfac;
                    s = tempreal * thetaqfac + s * thetapfac;
                }
            }
        }

        /// <summary>
        /// This method calculates the FFT spectrum.
        /// </summary>
        public static void Spectrum(double[] p_InputData, int p_SpectrumSize, int p_MinimumPeriod, int p_MaximumPeriod, out double[] p_PowerSpectrum)
        {
            if (p_MinimumPeriod < 2)
            {
                throw new ArgumentException("Invalid minimum period, must be greater than or equal to 2.", "MinimumPeriod");
            }

            if ((p_MaximumPeriod < p_MinimumPeriod) || (p_MaximumPeriod >= p_SpectrumSize))
            {
                throw new ArgumentException("Invalid maximum period, must be greater than or equal to MinimumPeriod.", "MaximumPeriod");
            }

            double[] REX;
            double[] IMX;
            FFT(p_InputData, p_SpectrumSize, out REX, out IMX);
            double totalPower = 0;
            int dim = 2 * p_SpectrumSize;
            p_PowerSpectrum = new double[p_SpectrumSize + 1];
            // Bin i of the padded transform matches period dim/i, so the band runs from
            // dim/maxPeriod up to the ceiling of dim/minPeriod. E.g. size 128 with periods 3..26
            // gives dim 256 and bins 9..86.
            int simpleMinPeriod = dim / p_MaximumPeriod;
            int simpleMaxPeriod = (dim - 1) / p_MinimumPeriod + 1;
            for (int i = simpleMinPeriod; i <= simpleMaxPeriod; i++)
            {
                var partialPower = REX[i] * REX[i] + IMX[i] * IMX[i];
                p_PowerSpectrum[i] = partialPower;
                totalPower += partialPower;
            }

            // Each bin in the band becomes its share of band power, so the band sums to 1, and
            // bins outside the band stay 0. Zero total power would make these values infinite or
            // NaN.
            totalPower = 1 / totalPower;
            for (int i = simpleMinPeriod; i <= simpleMaxPeriod; i++)
            {
                p_PowerSpectrum[i] = p_PowerSpectrum[i] * totalPower;
            }
        }

        /// <summary>
        /// This method calculates the FFT related spectrum peaks.
        /// </summary>
        public static void SpectrumPeak(double[] p_InputData, int p_SpectrumSize, int p_MinimumPeriod, int p_MaximumPeriod, out int p_PeakIndex, out double p_PeakValue)
        {
            if (p_MinimumPeriod < 2)
            {
                throw new ArgumentException("Invalid minimum period, must be greater than or equal to 2.", "MinimumPeriod");
            }

            if ((p_MaximumPeriod < p_MinimumPeriod) || (p_MaximumPeriod >= p_SpectrumSize))
            {
                throw new ArgumentException("Invalid maximum period, must be greater than or equal to MinimumPeriod.", "MaximumPeriod");
            }

            double[] REX;
            double[] IMX;
            FFT(p_InputData, p_SpectrumSize, out REX, out IMX);
            double totalPower = 0;
            p_PeakValue = 0;
            p_PeakIndex = 0;
            int dim = 2 * p_SpectrumSize;
            // Uses the same band as Spectrum. The peak starts at 0, so a band with no positive
            // power reports bin 0.
            int simpleMinPeriod = dim / p_MaximumPeriod;
            int simpleMaxPeriod = (dim - 1) / p_MinimumPeriod + 1;
            for (int j = simpleMinPeriod; j <= simpleMaxPeriod; ++j)
            {
                var partialPower = REX[j] * REX[j] + IMX[j] * IMX[j];
                totalPower += partialPower;
                if (partialPower > p_PeakValue)
                {
                    p_PeakValue = partialPower;
                    p_PeakIndex = j;
                }
            }

            // Dividing by total band power puts the peak on the same scale as Spectrum's values.
            p_PeakValue = p_PeakValue / totalPower;
        }
    }
}
