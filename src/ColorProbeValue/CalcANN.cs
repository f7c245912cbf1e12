using System;

namespace ColorProbeValue
{
    /// <summary>
    /// Enapsulates an Artificial Neural Network (ANN) AKA Neural Networks AKA Universal Function Approximation (UFA)
    /// </summary>
    public class CalcANN
    {
        /// <summary>
        /// Input-to-hidden weights, stored input-major: the weight from input j (0 is the bias) to
        /// hidden unit i is at [i + hiddenLayerCount * j].
        /// </summary>
        private double[] InputToHL;
        /// <summary>
        /// Hidden-to-output weights; index 0 is the hidden-layer bias.
        /// </summary>
        private double[] HLToOutput;
        private int inputCount;
        private int hiddenLayerCount;
        private bool useSigmoid;


        /// <summary>
        /// Initialize the ANN by parsing Coefficient values
        /// </summary>
        /// <param name="coeffs">Coefficients describing this network, flattened: input-to-hidden weights followed by hidden-to-output weights</param>
        /// <param name="inputCount">Number of inputs to the network</param>
        /// <param name="useSigmoid">True to use the sigmoid activation function, false to use the identity</param>
        public CalcANN(double[] coeffs, int inputCount, bool useSigmoid)
        {
            this.inputCount = inputCount;
            this.useSigmoid = useSigmoid;
            // The layout holds (inputCount+1)*h + (h+1) = h*(inputCount+2) + 1 coefficients, so h
            // is solved from the length. For example, 4 inputs and 61 coefficients give (61-1)/6 =
            // 10 hidden units. Any extra coefficients that don't fill a whole unit are ignored.
            this.hiddenLayerCount = (coeffs.Length - 1) / (inputCount + 2);
            InputToHL = new double[(inputCount + 1) * hiddenLayerCount];
            HLToOutput = new double[hiddenLayerCount + 1];

            for (int i = 0; i < InputToHL.Length; i++)
            {
                InputToHL[i] = coeffs[i];
            }
            for (int i = 0; i < HLToOutput.Length; i++)
            {
                HLToOutput[i] = coeffs[i + InputToHL.Length];
            }
        }


        /// <summary>
        /// Apply this ANN to provided inputs
        /// </summary>
        public double Calc(double[] input)
        {
            double[] nnInput = new double[inputCount + 1];
            double[] hiddenLayerFeedthrough = new double[hiddenLayerCount + 1];
            double nnOutput = 0.0f;

            // Only continue if we were provided the correct number of inputs
            if (input.Length != inputCount)
            {
                // A wrong input length yields 0 rather than an exception.
                return nnOutput;
            }

            nnInput[0] = 1; // Bias
            hiddenLayerFeedthrough[0] = 1; // Bias
            for (int i = 0; i < inputCount; i++)
            {
                nnInput[i + 1] = input[i];
            }

            for (int i = 0; i < hiddenLayerCount; i++)
            {
                hiddenLayerFeedthrough[i + 1] = 0.0f;
                for (int j = 0; j < inputCount + 1; j++)
                {
                    // Input-major indexing: consecutive hidden units for the same input are
                    // adjacent in the coefficient array.
                    hiddenLayerFeedthrough[i + 1] += nnInput[j] * InputToHL[i + hiddenLayerCount * j];
                }
                // The sum is negated because sigmoid() is 1/(1+e^val), so sigmoid(-s) is the usual
                // logistic in (0,1). The identity path also negates, so the same weights keep
                // their sign convention.
                hiddenLayerFeedthrough[i + 1] = (useSigmoid) ? sigmoid(-hiddenLayerFeedthrough[i + 1]) : -hiddenLayerFeedthrough[i + 1];
            }

            for (int i = 0; i < hiddenLayerCount + 1; i++)
            {
                nnOutput += hiddenLayerFeedthrough[i] * HLToOutput[i];
            }
            // With the sigmoid the result is in (0,1). Callers rescale it with postScale.
            return (useSigmoid) ? sigmoid(-nnOutput) : -nnOutput;
        }


        /// <summary>
        /// Implementation of the sigmoid saturation function
        /// </summary>
        /// <returns>Function result</returns>
        /// <param name="val">Input to test</param>
        public static double sigmoid(double val)
        {
            // This is 1/(1+e^val), the logistic of -val. Callers pass the negated sum.
            return 1 / (1 + Math.Exp(val));
        }
    }
}
