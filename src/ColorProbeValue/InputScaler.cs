using System;
using System.Linq;

namespace ColorProbeValue
{
    /// <summary>
    /// Maps a raw ADC count to a log-scale level using the model 1/count = offset + gain *
    /// e^(exp*y), fitted through two control points.
    /// </summary>
    public class InputScaler
    {
        /// <summary>
        /// Constant factors found to provide good exponential fit of curves for each color channel. These ended up being very similar to each other.
        /// </summary>
        private static readonly double[] ExpFactors = { 0.315086063343847, 0.301990311887553, 0.287334961563689, 0.30103658357913 };

        /// <summary>
        /// Coefficients of equations to join two lines on log-scale plot
        /// </summary>
        private double exp, offset, gain;

        /// <summary>
        /// Control points of the scaling curve
        /// </summary>
        private double[] x, y;


        /// <summary>
        /// Initialize the ADC scaling factors, establing the control curve
        /// </summary>
        /// <param name="chan">Index to this channel in light or color mode</param>
        /// <param name="newExpFactor">Override the index for the exponent coefficient with this one</param>
        public InputScaler(int chan, double newExpFactor)
        {
            // Channel indexes beyond the table fall back to channel 0's factor.
            int channel = (chan < ExpFactors.Length) ? chan : 0;
            // A non-positive override, including 0 from the settings file, keeps the built-in
            // factor.
            exp = (newExpFactor > 0) ? newExpFactor : ExpFactors[channel];

            x = new double[2];
            y = new double[2];
            // With all points zero, calcGainOffset substitutes distinct tiny values, so the
            // coefficients are still finite before calibration.
            x[0] = x[1] = y[0] = y[1] = 0;

            calcGainOffset();
        }


        /// <summary>
        /// Set all scale factors in order
        /// </summary>
        public void SetScale(double x0, double x1, double y0, double y1)
        {
            x[0] = Math.Min(x0, x1);
            x[1] = Math.Max(x0, x1);
            // Each y stays paired with its x after the two points are sorted by x.
            y[0] = (x[0] == x0) ? y0 : y1;
            y[1] = (x[1] == x0) ? y0 : y1;
            calcGainOffset();
        }


        /// <summary>
        /// Set first factors (minimum values) for control linee
        /// </summary>
        public void SetMin(double xMin, double yMin)
        {
            x[0] = xMin;
            y[0] = yMin;
            calcGainOffset();
        }


        /// <summary>
        /// Set second factors (maximum values) for control linee
        /// </summary>
        public void SetMax(double xMax, double yMax)
        {
            x[1] = xMax;
            y[1] = yMax;
            calcGainOffset();
        }


        /// <summary>
        /// Apply the configured scaling factors to a count from the ADC
        /// </summary>
        /// <param name="count">Count from the ADC to scale</param>
        /// <returns>Scaled value</returns>
        public double ApplyScale(double count)
        {
            // Inverse of the model: y = ln((1/count - offset)/gain) / exp. The division by 10
            // means calibration levels 9.5 and 2.5 come out as 0.95 and 0.25. If the log argument
            // is not positive, the result is NaN.
            return Math.Log((1.0 / count - offset) / gain) / exp / 10.0;
        }


        /// <summary>
        /// Calculate the coefficients to transform the ADC counts, given monotonicity assumption
        /// </summary>
        private void calcGainOffset()
        {
            // We do this to avoid dividing by zero... basic CYA
            if (x[0] <= 0.0) x[0] = 1.0e-10;
            // The two floors differ so that both points at zero don't give identical x values,
            // which would make the fit degenerate.
            if (x[1] <= 0.0) x[1] = 1.0e-9;
            if (y[0] <= 0.0) y[0] = 1.0e-10;
            if (y[1] <= 0.0) y[1] = 1.0e-9;

            // Two equations, 1/x = offset + gain*e^(exp*y), one per point; subtracting them
            // eliminates offset.
            gain = (1.0 / x[1] - 1.0 / x[0]) / (Math.Exp(exp * y[1]) - Math.Exp(exp * y[0]));
            offset = (1.0 / x[1] - gain * Math.Exp(exp * y[1]));
        }
    }
}
