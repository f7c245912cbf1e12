/*
 * Runs a line-based colour-guessing loop on standard input. At startup it reads clrguess.ini from
 * the working directory. The sections Red, Green, Blue and Clear each build an InputScaler, and
 * the sections Hue, Value and Chroma build the ProcessSteps for one MunsellGuess. Each line of
 * exactly five space-separated tokens is a command letter followed by four channel counts. "w"
 * sets each channel's first control point to (count, 9.5), "b" sets the second point to (count,
 * 2.5), and "g" scales the counts and prints the guessed Munsell string. Other lines are ignored,
 * and end of input ends the program.
 */
using System;
using System.Globalization;
using System.Linq;

using ColorProbeValue;

namespace clrguess
{
    class Program
    {
        static void Main(string[] args)
        {
            InputScaler[] pwl = new InputScaler[4];
            ProcessSteps[] processSteps = new ProcessSteps[3];


            // Read input scaling factors from settings file
            IniFile settings = new IniFile(@".\clrguess.ini");

            for (int i = 0; i < 4; i++)
                pwl[i] = ReadInputSettings(settings, inputNames[i]);

            for (int i = 0; i < 3; i++)
                processSteps[i] = ReadOutputSettings(settings, outputNames[i]);
           

            // The steps are passed in outputNames order: hue, value, then chroma.
            MunsellGuess guess = new MunsellGuess(processSteps[0], processSteps[1], processSteps[2]);


            while (true)
            {
                string line = Console.ReadLine();
                if (line == null)
                    break;
                string[] tokens = line.Split(' ');
                if (tokens.Length == 5)
                {
                    switch (tokens[0])
                    {
                        case "w": // White command
                            for (int i=0; i<4; i++)
                            {
                                // A token that fails to parse leaves that channel's control point
                                // unchanged. Parsing here uses the current culture, unlike the
                                // settings file, which is read with the invariant culture.
                                try { pwl[i].SetMin(Convert.ToDouble(tokens[i + 1]), 9.5); }
                                catch { }
                            }
                            break;
                        case "b": // Black command
                            for (int i = 0; i < 4; i++)
                            {
                                try { pwl[i].SetMax(Convert.ToDouble(tokens[i + 1]), 2.5); }
                                catch { }
                            }
                            break;
                        case "g": // Guess command
                            double[] guessInput = new double[4];
                            for (int i = 0; i < 4; i++)
                            {
                                // A token that fails to parse leaves that input at 0.
                                try { guessInput[i] = pwl[i].ApplyScale(Convert.ToDouble(tokens[i + 1])); }
                                catch { }
                            }


                            Console.WriteLine(guess.estimateMunsellColor(guessInput));
                            break;
                    }
                }
            }

        }

        private static readonly string[] inputNames = { "Red", "Green", "Blue", "Clear" };
        private static readonly string[] outputNames = { "Hue", "Value", "Chroma" };


        private static InputScaler ReadInputSettings(IniFile settings, string input)
        {
            // An absent key reads as "", which Convert rejects with an exception, so every key
            // must be present. An exp of 0 or less selects the scaler's built-in exponent for that
            // channel.
            int chan = Convert.ToInt16(settings.IniReadValue(input, "channel"));
            double exp = Convert.ToDouble(settings.IniReadValue(input, "exp"), CultureInfo.InvariantCulture);

            return new InputScaler(chan, exp);
        }

        
        private static ProcessSteps ReadOutputSettings(IniFile settings, string output)
        {
            ProcessSteps steps;
            steps.absoluteLimits = SplitCSV(settings.IniReadValue(output, "limits"));
            steps.granularity    = Convert.ToDouble(settings.IniReadValue(output, "granularity"), CultureInfo.InvariantCulture);
            steps.postScale      = SplitCSV(settings.IniReadValue(output, "postscale"));
            steps.wrap           = Convert.ToBoolean(settings.IniReadValue(output, "wrap"));
            steps.useSigmoid     = Convert.ToBoolean(settings.IniReadValue(output, "usesigmoid"));

            string temp = "";
            string weightCSV = "";
            int n = 0;
            // The pieces weights0, weights1 and so on are read until the first empty one and
            // joined with no separator. Every piece except the last must therefore end with a
            // comma.
            do
            {
                temp = settings.IniReadValue(output, "weights" + n);
                weightCSV += temp;
                n += 1;
            } while (temp != "" && temp != null);

            steps.ANNWeights = SplitCSV(weightCSV);
            
            return steps;
        }


        private static double[] SplitCSV(string input)
        {
            // Each comma-separated field must parse as an invariant-culture number. An empty
            // string splits into one empty field, which Convert rejects.
            string[] splits = input.Split(',');
            double[] numbers = new double[splits.Length];
            for (int i = 0; i < splits.Length; i++)
            {
                numbers[i] = Convert.ToDouble(splits[i], CultureInfo.InvariantCulture);
            }

            return numbers;
        }
    }
}
