/*
 * Runs the clrguess program as a child process, feeding it calibration and sample lines on
 * standard input, and checks each printed line against a code computed in-process. Expected
 * rebuilds the calibration with InputScaler and MunsellGuess. Each of the four channels is fitted
 * so that its white reading maps to 9.5 and its black reading to 2.5. The child's answer must
 * equal this in-process code.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using ColorProbeValue;
using Xunit;

public class ClrguessTests
{
    /// <summary>Runs clrguess.exe under Mono in its folder, beside clrguess.ini, in the given locale, and returns what it prints.</summary>
    static string[] Clrguess(string input, string locale = "C")
    {
        var start = new ProcessStartInfo("mono", "clrguess.exe")
        {
            WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory,
            RedirectStandardInput = true,
            RedirectStandardOutput = true,
            UseShellExecute = false,
        };
        // LC_ALL sets the child's locale, which lets the first test check that comma-decimal
        // locales give the same output.
        start.EnvironmentVariables["LC_ALL"] = locale;
        using (var process = Process.Start(start))
        {
            process.StandardInput.Write(input);
            // Closing standard input gives the child end of input, so it can finish writing before
            // ReadToEnd returns.
            process.StandardInput.Close();
            // Output is read to the end before WaitForExit, so a full output pipe cannot leave
            // both processes waiting.
            string output = process.StandardOutput.ReadToEnd();
            process.WaitForExit();
            // RemoveEmptyEntries drops the empty piece after the trailing newline, leaving one
            // entry per printed code.
            return output.Split(new[] { '\n' }, StringSplitOptions.RemoveEmptyEntries);
        }
    }

    /// <summary>What the built-in networks guess for these counts, after the same calibration.</summary>
    static string Expected(double[] white, double[] black, double[] counts)
    {
        var scaled = Enumerable.Range(0, 4).Select(i =>
        {
            var scaler = new InputScaler(i, 0);
            scaler.SetMin(white[i], 9.5);
            scaler.SetMax(black[i], 2.5);
            // A count of 0 is passed on unscaled as 0. The second test relies on this for the
            // count that fails to parse.
            return counts[i] == 0 ? 0 : scaler.ApplyScale(counts[i]);
        });
        return new MunsellGuess().estimateMunsellColor(scaled.ToArray());
    }

    [Fact]
    public void CalibratesAndGuessesWithTheShippedSettings()
    {
        var output = Clrguess("w 120 98 75 300\nb 900 850 700 2400\ng 400 380 300 1100\n");
        var code = Expected(new double[] { 120, 98, 75, 300 }, new double[] { 900, 850, 700, 2400 }, new double[] { 400, 380, 300, 1100 });
        Assert.Matches(MunsellGuessTests.MunsellCode, code);
        Assert.Equal(new[] { code }, output);
        // A locale that writes decimals with a comma reads the same settings and writes the same code.
        Assert.Equal(output, Clrguess("w 120 98 75 300\nb 900 850 700 2400\ng 400 380 300 1100\n", "de_DE.UTF-8"));
    }

    [Fact]
    public void IgnoresOtherLinesAndZeroesACountThatDoesNotParse()
    {
        // Only the last g line should print. "g 1 2 3" has three counts and the x line is not a
        // command, while "abc" is read as 0.
        var output = Clrguess("w 120 98 75 300\nb 900 850 700 2400\ng 1 2 3\nx 1 2 3 4\ng 400 380 300 abc\n");
        var code = Expected(new double[] { 120, 98, 75, 300 }, new double[] { 900, 850, 700, 2400 }, new double[] { 400, 380, 300, 0 });
        Assert.Equal(new[] { code }, output);
    }
}
