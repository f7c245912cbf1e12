/*
 * Turns four scaled channel readings into a Munsell notation string such as "5.9YR-6-4.5", or a
 * neutral one such as "N-6". Three CalcANN networks, one each for hue, value and chroma, read the
 * same four inputs. ProcessOutput runs one network and applies its ProcessSteps in a fixed order:
 * linear post-scaling, then wrapping or clamping to the absolute limits, then rounding to a
 * granularity. estimateMunsellColor splits the hue angle into one of ten named bands with a 0 to
 * 10 position inside that band. Both constructors fill the three ProcessSteps before building the
 * networks, since the networks are built from those steps.
 */
using System;
using System.Globalization;
using System.Linq;

namespace ColorProbeValue
{
    /// <summary>
    /// Structure used to contain parameters defining a given output stream (Hue/Value/Chroma)
    /// </summary>
    public struct ProcessSteps
    {
        /// <summary>
        /// Flattened network coefficients passed to CalcANN with four inputs. CalcANN derives its
        /// hidden-node count as (length − 1) / 6 and reads the input-to-hidden weights first, then
        /// the hidden-to-output weights.
        /// </summary>
        public double[] ANNWeights;
        /// <summary>
        /// When true, each hidden node and the final output go through the logistic function, so
        /// the raw network output lies between 0 and 1 before postScale is applied.
        /// </summary>
        public bool useSigmoid;
        /// <summary>
        /// Low and high ends: a raw output r becomes low + (high − low)·r, so {2.5, 9.5} maps 0.5
        /// to 6.0. A null array, or one whose length is not two, skips this step.
        /// </summary>
        public double[] postScale;
        /// <summary>
        /// Step size for the final rounding. Zero or a negative value disables rounding.
        /// </summary>
        public double granularity;
        /// <summary>
        /// Low and high bounds, applied after postScale. A null array, or one whose length is not
        /// two, skips this step.
        /// </summary>
        public double[] absoluteLimits;
        /// <summary>
        /// True wraps the value around the limits, as for an angle such as hue; false clamps the
        /// value to them.
        /// </summary>
        public bool wrap;
    }


    /// <summary>
    /// Holds one network and one ProcessSteps per output. All six are set only in the constructors
    /// and are reused by every estimateMunsellColor call.
    /// </summary>
    public class MunsellGuess
    {
        /// <summary>
        /// Default ANN weights for guessing "Hue"
        /// </summary>
        private static readonly double[] defaultHueWeights = { -13.0067634165325, 26.603392404995, 31.6989337235061, 0.955265048254237, -7.09846129217056, 2.07520238941325, 23.6370968148467, -9.36684789144552, -0.615965457537397, -0.629454009907013, 0.336051811902727, 0.660797319959423, -32.6887314156848, -39.3930763468098, 26.0057564169217, 55.1452823370833, 0.541700105529779, 45.97626186358, -36.3512521804231, 41.8132465549977, -78.5655171280972, 21.1051514877881, 13.5232851102795, -7.95444797102094, -15.0873534989759, -33.8139739426757, -1.78445061422851, 3.86722487528277, 70.3245300797896, 43.5209005742355, -44.2778957174511, 62.4531126443554, 1.02777965122599, 3.55521285196115, -6.44443781778957, -15.3013981420788, 64.3614061166335, -21.794486874789, -13.3611913103912, 57.8606195600018, -66.8191505169818, 78.1076225466284, -10.4989095387774, -32.1465727511914, 48.3762029608042, 51.9436942292419, 11.4643519274422, 35.7259984143908, -43.8453711020984, 67.6593800301676, -45.2495703846256, 32.3590713687955, -15.5860577452238, -18.9018364434595, -46.9073923465112, -34.3946735585827, -17.5477585850818, -23.17397085457, 67.3968205318409, 43.4685172322235, -1.46482051132259, -17.9875392402795, 54.757510713071, 26.6149270111662, 49.4186905340577, 109.05581147047, 6.30513645617658, 1.52553403297104, -14.6850768413384, -31.1881326475904, 48.1279888167201, -57.4795115343178, -31.0763150616177, 21.1169234146137, -6.52869445932397, 25.66887808525, -4.06251375476209, 42.7631852929677, -14.6582841452425, -3.54650661474525, -4.00650996587432, 9.45222050716378, 20.6498754771405, -13.1713797782518, 34.5874295874118, -21.7444382140631, 18.4608983002766, 201.252325971216, 26.1625056640487, 11.6905166846858, 18.8263848379017, 3.69130721930717, -31.4718278158815, -29.0959354151807, -32.4035118434753, -85.2785075330928, -18.3652138203518, 4.3321371573678, 38.1475678150985, -26.8763863978273, 25.71506489901, -10.4929732024472, 5.36733002487515, -50.678809608743, -11.925815181195, -26.2393731811021, -5.481425134642, 1.50856373552463, 22.2852848165091, -9.13045354492726, -10.4177765796479, -37.2262181798119, -21.5754367257567, 15.5079841337799, 36.5172081108218, -0.132014016048456, 5.14991852581585, -214.867867657527, -15.8050695932776, -28.6407343147364, -12.2138567134202, 11.6673592551358, 6.7374035295676, -1.7159224687458, -3.10141662813543, -8.34472142582755, 22.04112272839, -5.51876012614344, -10.0648586882992, 2.6504900291876, -9.80746316639977, -7.35238366290028, -10.5445291284056, -24.0426461908106, 10.0873156763786, 24.0142214197839, 0.0458102665218987, 30.284972498016, -16.7725725353767, 20.2706428580161, -18.7782600600695, 7.64353200885679, -6.40223506255532, -17.3679807996432, -6.7857020701535, -21.4483981669699, -6.05295553676772, 37.2383000795644, 32.2574918447086, 14.3745574168245, 0.772496845520386, 0.937300978323334, 7.1335765485584, -3.32235164655363, 7.1724433390916, 1.1621200176634, 45.628458295186, 10.4093271329186, -5.72743986355492, 17.7480356455709, 35.394642055143, 42.0398464288217, 16.1699017941923, 5.83145886317986, 7.42555942205964, 18.3974594514495, -7.19019841451314, -9.1615730789785, 58.8087898441609, 5.13364029620711, -52.975390105381, -16.0932865684373, -19.2928264616607, 0.308621588465528, 7.45792234303663, -1.13519852280812, -62.8795508894722, 9.04746440758034, -88.8111474582568, 8.28888696436572, -30.2879744344673 };


        /// <summary>
        /// Granularity parameter for guessing "Hue"
        /// </summary>
        private static readonly double defaultHueGranularity = 0.025;


        /// <summary>
        /// Scaling factors for guessing "Hue"
        /// </summary>
        private static readonly double[] defaultHuePostScale = { Math.PI / 10.0, 3.0*Math.PI / 2.0 };

        
        /// <summary>
        /// Absolute limits for guessing "Hue"
        /// </summary>
        private static readonly double[] defaultHueLimits = { 0, 2.0 * Math.PI };


        /// <summary>
        /// Default ANN weights for guessing "Chroma"
        /// </summary>
        private static readonly double[] defaultChromaWeights = { 0.50218250444236, 24.9224151753106, -3.53658839649764, 2.73332119950923, 46.1275186631219, -34.8698425396538, 7.49578563657376, 4.15903910092326, -45.7256177657149, -1.00251052659651, -22.2016195184007, 38.1775289428574, 14.2498333119176, -5.86143231111693, -64.9743731314765, -15.7396951440183, -7.79928051434949, -3.91079325586615, -30.1250689770493, 25.7734353143605, 37.5445299132719, -0.92475119079915, 21.8395121664703, -3.94686497785414, 39.7801616105444, 19.090550931608, 7.89133537099026, 0.182254809454805, -12.8775833942113, -33.1024050349178, -8.63638038389991, 12.4800736117758, -11.6897577084705, -12.3907856900014, 7.05596776691785, 17.9578414404876, 21.7544537249343, 20.0681390045035, -1.26137719209853, 5.56822738246651, -8.23685435020303, 29.8771781399012, -25.0081071718154, -4.93616925416012, -23.7505208870242, -6.66615751375059, 4.5806398425689, -15.6487806303174, -25.2438474047438, 3.27951876383681, 7.48708302293055, 35.6792858216733, 20.4762798675554, -24.2513638876724, 16.7844506008625, -31.6482739709399, -0.291003276840902, -6.15667893408075, -23.7525132788275, -21.4036893322014, 33.9981867395069 };


        /// <summary>
        /// Granularity parameter for guessing "Chroma"
        /// </summary>
        private static readonly double defaultChromaGranularity = 0.5;


        /// <summary>
        /// Scaling factors for guessing "Chroma"
        /// </summary>
        private static readonly double[] defaultChromaPostScale = { 0, 8.0 };


        /// <summary>
        /// Absolute limits for guessing "Chroma"
        /// </summary>
        private static readonly double[] defaultChromaLimits = { 0, 10.0 };


        /// <summary>
        /// Default ANN weights for guessing "Value"
        /// </summary>
        private static readonly double[] defaultValueWeights = { 18.1922509259407, -13.0743116453649, 9.57140162303175, 1.46428085519263, 16.5527345737273, 21.8231811596337, -0.851396932137011, -6.19466278067403, 13.0593034176841, 4.75579569992309, -0.725474349300431, -19.3708240632004, 13.4258389027489, 5.17007409509634, 10.5330122826295, -0.521603708691818, 12.3351417637446, 9.64087690630145, 1.49492327816836, 10.8731544758636, 8.54666008715976, 21.3441211235524, 2.3954022829916, -11.5506355020961, 0.819126243027587, 0.499050856362378, 1.4878711909359, -28.2690245938204, -9.755438908476, 3.11148314936848, 10.4116689495125, -4.96403970967128, 20.5388479079739, 2.13537671513875, 14.645463484892, 0.152750996181451, 3.61767526449359, -4.54578048858208, 6.39335210098065, 2.13638929490974, 3.12178244083432, -10.2111636233153, -3.40566990666415, 0.650960949443212, 6.06847689743716, -0.861423363013077, 5.56300448333331, 5.79533489920116, 10.4990228096556, 2.15337444395857, 8.64833998535424, 20.3315277844906, -1.15682315495011, -5.56161304283004, 0.915082258981987, -5.43013061056591, 1.73660721548581, 25.627333295405, -22.5115104136999, 0.769556805862796, -7.04998632424786, -11.3485260768458, 36.8630195569282, 7.38126890377099, -9.6812223692112, -18.0118304430598, -12.5468600704074, 2.44172882218674, -12.7775713342307, 1.34060245954434, 6.7611416709975, 17.1262278597592, -7.43440116159177, -6.80154818364352, 3.60716059386853, -1.46828755302976, -15.0169078276528, -13.0962570669407, 23.1981492125698, -9.55131757008088, 1.49556181777896, -14.2259211619988, -8.22309211563967, 11.7124270813417, 0.868501954494179, 1.57436676371067, 1.32836691240363, 50.9271225458557, 8.76037754018023, -2.39101815399902, 13.0572398023604, 16.5883469745116, -5.60754548419935, -3.17464743163629, 18.0054847637505, 1.25398162096005, -4.22358824796456, -5.65395827952759, 4.58996443176597, 2.98217894528441, 1.06155905800763, -6.68436854880338, 1.8929893299803, 5.9827924737276, 0.0321370925602011, 0.581491235733449, 6.77616556825035, 7.65325774851127, 1.71024918612437, 6.34486437178994, 7.21640023161267, 33.9195580841633, -3.58692679662819, -2.06097150251375, -0.513038336832212, -5.89137141561523, -0.525984478472946, 13.8107660132171, -36.9726900050124, 0.460106583421278, 4.25883715768647, -1.03293154605026, 20.0346776225956, 2.54464887645844, 7.66850186670218, -4.7969540022936, -3.47564274792763, -2.93768791068365, 0.036028406366375, 1.63701141401525, 4.25782369482587, -1.3839634671945, -1.69838276518407, -0.696559595401713, 2.9772608593359, -0.852894698117174, 0.608858620470435, 1.70363473299625, 13.1733159373451, 0.69850789543047, 6.11310374930096, 12.2133930143754, -3.84212387769181, -0.468949812252073, 0.268321281776964, -3.84380044662243, 0.647392902404609, 32.5017100877289, -16.1840476245635, -0.904305044041339, -3.36980300958326, 6.4583342742265, -11.4484915036771, 24.8884197401128, 3.54030227601532, -4.70311838383525, -11.453087147636, -22.5851086436567, 8.41940199036439, -11.7697222848046, 1.94703769836094, 2.96097023425538, 12.1603425999541, -17.6214026573949, 6.34147394072585, 9.77446693807571, -8.07573742615216, -12.9461974801021, -12.0167831219777, 5.74168373435144, -13.8656821329208, 8.64069561181245, -12.7118747470835, -9.51629633966282, 21.2610474100286, 6.42863986965929, 8.44552889196374, -7.38541689866514, 43.0532041690623, -4.49447610935851, -11.8818190735966 };


        /// <summary>
        /// Granularity parameter for guessing "Value"
        /// </summary>
        private static readonly double defaultValueGranularity = 0.5;


        /// <summary>
        /// Scaling factors for guessing "Value"
        /// </summary>
        private static readonly double[] defaultValuePostScale = { 2.5, 9.5 };
        

        /// <summary>
        /// Absolute limits for guessing "Value"
        /// </summary>
        private static readonly double[] defaultValueLimits = { 0, 10.0 };


        /// <summary>
        /// Artificial Neural Networks (three types) to guess Munsell coordinates
        /// </summary>
        private CalcANN hueGuess, valueGuess, chromaGuess;


        /// <summary>
        /// Parameters for each output type
        /// </summary>
        private ProcessSteps hueSteps, valueSteps, chromaSteps;

        
        /// <summary>
        /// Thickness of each hue band
        /// </summary>
        private static readonly double hueBandSplit = 2.0 * Math.PI / 10.0;


        /// <summary>
        /// Labels for returned Hues
        /// </summary>
        private static readonly string[] hueBand = { "R", "YR", "Y", "GY", "G", "BG", "B", "PB", "P", "RP" };


        /// <summary>
        /// Given a decoded input, return a string containing parsed Munsell coordinates
        /// </summary>
        /// <param name="x">Array of decoded inputs</param>
        /// <returns>String containing guessed munsell coordinates</returns>
        public string estimateMunsellColor(double[] x)
        {
            // The three networks share one input array, which must hold exactly four values. With
            // any other length Calc returns 0, so each output becomes its postScale low end before
            // the limits and rounding are applied.
            double hueGuessBand = ProcessOutput(x, hueSteps, hueGuess);
            double valueGuessBand = ProcessOutput(x, valueSteps, valueGuess);
            double chromaGuessBand = ProcessOutput(x, chromaSteps, chromaGuess);

            // hueBandSplit is 2π/10 ≈ 0.628 rad, so the angle selects one of ten bands. For
            // example, 1.0 rad gives index floor(1.0/0.628) = 1 ("YR") and a position of 10·(1.0 −
            // 0.628)/0.628 ≈ 5.9.
            int hueGuessIndex = (int)Math.Floor(hueGuessBand / hueBandSplit);
            double hueGuessPart = 10.0 * (hueGuessBand - hueGuessIndex * hueBandSplit) / hueBandSplit;

            // Special case - a hue at the start of a band is written as 10 of the previous band
            if (hueGuessPart == 0)
            {
                // An angle exactly on a band start is written as 10 of the band before it. From
                // the first band the index drops to −1 and is wrapped to 9, so 0 rad reads as
                // "10.0RP".
                hueGuessIndex -= 1;
                hueGuessPart = 10.0;
            }
            if (hueGuessIndex < 0)
            {
                hueGuessIndex = 9;
            }

            // The hue position is printed with one decimal and a dot regardless of locale, then
            // the band label and a dash, for example "5.9YR-".
            string hueGuessString = hueGuessPart.ToString("F1", CultureInfo.InvariantCulture) + hueBand[hueGuessIndex] + "-";

            // A chroma rounded to 0 means neutral grey, so the hue string is dropped and only the
            // value is reported, as in "N-6". With the default chroma steps (postScale 0 to 8,
            // granularity 0.5), this happens when the scaled chroma is at most 0.25, since
            // Math.Round takes 0.5 to the even 0.
            if (chromaGuessBand == 0)
            {
                return "N-" + valueGuessBand.ToString(CultureInfo.InvariantCulture);
            }

            // Value and chroma use default number formatting, so whole numbers print without a
            // decimal. For example, value 6.0 and chroma 4.5 give "5.9YR-6-4.5".
            return hueGuessString + valueGuessBand.ToString(CultureInfo.InvariantCulture) + "-" + chromaGuessBand.ToString(CultureInfo.InvariantCulture);
        }


        /// <summary>
        /// Construct this NN with provided parameter banks
        /// </summary>
        public MunsellGuess(ProcessSteps hue, ProcessSteps value, ProcessSteps chroma)
        {
            // The structs are copied field by field, but their postScale and limits arrays are
            // still the caller's. The weights, by contrast, are copied into CalcANN's own arrays,
            // so later edits to ANNWeights do not reach the networks.
            hueSteps = hue;
            valueSteps = value;
            chromaSteps = chroma;

            // Every network is built for exactly four inputs, matching the four channels.
            hueGuess = new CalcANN(hueSteps.ANNWeights, 4, hueSteps.useSigmoid);
            valueGuess = new CalcANN(valueSteps.ANNWeights, 4, valueSteps.useSigmoid);
            chromaGuess = new CalcANN(chromaSteps.ANNWeights, 4, chromaSteps.useSigmoid);
        }


        /// <summary>
        /// Construct this NN with default parameters
        /// </summary>
        public MunsellGuess()
        {
            // Each default struct points at the shared static tables. Hue wraps over 0 to 2π,
            // while value and chroma are clamped to 0 to 10; all three use the logistic
            // activation.
            hueSteps.ANNWeights = defaultHueWeights;
            hueSteps.granularity = defaultHueGranularity;
            hueSteps.postScale = defaultHuePostScale;
            hueSteps.useSigmoid = true;
            hueSteps.wrap = true;
            hueSteps.absoluteLimits = defaultHueLimits;

            valueSteps.ANNWeights = defaultValueWeights;
            valueSteps.granularity = defaultValueGranularity;
            valueSteps.postScale = defaultValuePostScale;
            valueSteps.useSigmoid = true;
            valueSteps.wrap = false;
            valueSteps.absoluteLimits = defaultValueLimits;

            chromaSteps.ANNWeights = defaultChromaWeights;
            chromaSteps.granularity = defaultChromaGranularity;
            chromaSteps.postScale = defaultChromaPostScale;
            chromaSteps.useSigmoid = true;
            chromaSteps.wrap = false;
            chromaSteps.absoluteLimits = defaultChromaLimits;

            // The networks are created only after the steps are filled, because they read
            // ANNWeights and useSigmoid from them.
            hueGuess = new CalcANN(hueSteps.ANNWeights, 4, hueSteps.useSigmoid);
            valueGuess = new CalcANN(valueSteps.ANNWeights, 4, valueSteps.useSigmoid);
            chromaGuess = new CalcANN(chromaSteps.ANNWeights, 4, chromaSteps.useSigmoid);
        }


        /// <summary>
        /// Process a single output of the NN - renormalizingh output range, clamping endpoints if not wrapped and quantizing if required
        /// </summary>
        /// <param name="input">Input array to the NN</param>
        /// <param name="steps">Parameters for this output</param>
        /// <param name="nn">Neural Network to operate on</param>
        /// <returns>Processed output from the NN</returns>
        public static double ProcessOutput(double[] input, ProcessSteps steps, CalcANN nn)
        {
            double output = nn.Calc(input);

            // Apply scaling factors after generating output, if any are set
            if ((steps.postScale != null) && (steps.postScale.Length == 2))
            {
                // With the hue defaults {π/10, 3π/2}, a raw output of 0.5 becomes π/10 + 0.5·1.4π
                // = 0.8π ≈ 2.51 rad.
                output = (steps.postScale[1] - steps.postScale[0]) * output + steps.postScale[0];
            }

            // Apply absolute limitations, either wrapping this value to the new span, or clamping it between endpoints
            if ((steps.absoluteLimits != null) && (steps.absoluteLimits.Length == 2))
            {
                // Wrapping treats the upper limit as the period. For hue, −0.3 becomes 2π − 0.3 ≈
                // 5.98, and 7.0 becomes 7.0 − 2π ≈ 0.72. A value equal to the upper limit is left
                // unchanged, since only values above it are reduced.
                if (steps.wrap)
                {
                    while (output < steps.absoluteLimits[0])
                    {
                        output += steps.absoluteLimits[1];
                    }
                    while (output > steps.absoluteLimits[1])
                    {
                        output -= steps.absoluteLimits[1];
                    }
                }
                else
                {
                    // Clamping pins out-of-range values to the nearer bound; for value, 10.4
                    // becomes 10 and −0.2 becomes 0.
                    if (output < steps.absoluteLimits[0])
                    {
                        output = steps.absoluteLimits[0];
                    }
                    if (output > steps.absoluteLimits[1])
                    {
                        output = steps.absoluteLimits[1];
                    }
                }
            }

            // Quantize output to the provided granularity, if applyable
            if (steps.granularity > 0)
            {
                // Math.Round uses banker's rounding by default, so a value exactly halfway between
                // steps goes to the even multiple. With granularity 0.5, 6.2 gives round(12.4)·0.5
                // = 6.0, and 6.25 gives round(12.5)·0.5 = 6.0 as well.
                output = Math.Round(output / steps.granularity) * steps.granularity;
            }

            return output;
        }
    }
}
