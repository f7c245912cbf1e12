/*
 * Unit tests for MunsellGuess, CalcANN, ProcessOutput and InputScaler. They use hand-built
 * identity networks that pass one input straight through, so every expected code can be worked out
 * by hand.
 */
using System;
using ColorProbeValue;
using Xunit;

public class MunsellGuessTests
{
    /// <summary>
    /// Matches either N followed by a value, or a hue such as 5.0GY followed by a value and a
    /// chroma, each joined by hyphens.
    /// </summary>
    internal const string MunsellCode = @"^(N|\d+\.\d(R|YR|Y|GY|G|BG|B|PB|P|RP)-\d+(\.\d+)?)-\d+(\.\d+)?$";

    /// <summary>A network of one hidden unit whose output is its input number 'input' of 'count'.</summary>
    static CalcANN Identity(int input, int count) => new CalcANN(IdentityWeights(input, count), count, false);

    static double[] IdentityWeights(int input, int count)
    {
        // There are count + 3 weights, all zero except two entries set to -1. Per the summary
        // above, this makes the single hidden unit output its chosen input unchanged.
        var weights = new double[count + 3];
        weights[input + 1] = -1;
        weights[count + 2] = -1;
        return weights;
    }

    /// <summary>
    /// Each ProcessSteps passes through one input: hue is input 0, value is input 1, chroma is
    /// input 2.
    /// </summary>
    static ProcessSteps Steps(int input) => new ProcessSteps { ANNWeights = IdentityWeights(input, 4) };

    [Fact]
    public void BuiltInNetworksGiveAMunsellCode()
    {
        Assert.Matches(MunsellCode, new MunsellGuess().estimateMunsellColor(new[] { 0.5, 0.4, 0.3, 0.6 }));
    }

    [Fact]
    public void HueBandsAndNeutralCodes()
    {
        var guess = new MunsellGuess(Steps(0), Steps(1), Steps(2));
        // One band is a tenth of a circle in radians. For example, 3.5 * band falls mid-way
        // through the fourth band, after R, YR and Y, giving 5.0GY.
        double band = 2.0 * Math.PI / 10.0;
        Assert.Equal("5.0GY-6-4", guess.estimateMunsellColor(new[] { 3.5 * band, 6, 4, 0 }));
        // The start of a band is written as 10 of the band before, and of RP before R.
        Assert.Equal("10.0YR-6-4", guess.estimateMunsellColor(new[] { 2 * band, 6, 4, 0 }));
        Assert.Equal("10.0RP-6-4", guess.estimateMunsellColor(new[] { 0, 6, 4, 0.0 }));
        // A chroma of 0 gives a neutral code that carries only the value.
        Assert.Equal("N-6", guess.estimateMunsellColor(new[] { 3.5 * band, 6, 0, 0 }));
    }

    [Fact]
    public void ProcessOutputScalesWrapsClampsAndQuantizes()
    {
        var nn = Identity(0, 1);
        var steps = new ProcessSteps { postScale = new[] { 2.0, 4.0 } };
        Assert.Equal(3, MunsellGuess.ProcessOutput(new[] { 0.5 }, steps, nn));
        steps = new ProcessSteps { absoluteLimits = new[] { 0, 10.0 }, wrap = true };
        // With wrap on and limits 0 to 10, out-of-range results wrap around: 23 becomes 3, and -4
        // becomes 6.
        Assert.Equal(3, MunsellGuess.ProcessOutput(new[] { 23.0 }, steps, nn));
        Assert.Equal(6, MunsellGuess.ProcessOutput(new[] { -4.0 }, steps, nn));
        steps.wrap = false;
        // With wrap off, results are clamped to the limits instead: 12 becomes 10, and -1 becomes
        // 0.
        Assert.Equal(10, MunsellGuess.ProcessOutput(new[] { 12.0 }, steps, nn));
        Assert.Equal(0, MunsellGuess.ProcessOutput(new[] { -1.0 }, steps, nn));
        steps.granularity = 0.5;
        // A granularity of 0.5 rounds to the nearest half, so 7.3 becomes 7.5.
        Assert.Equal(7.5, MunsellGuess.ProcessOutput(new[] { 7.3 }, steps, nn));
    }

    [Fact]
    public void CalcAnnAnswersZeroToTheWrongNumberOfInputs()
    {
        // This network expects two inputs, so a one-element array gives 0 instead of the input.
        Assert.Equal(0, Identity(0, 2).Calc(new[] { 5.0 }));
        Assert.Equal(5, Identity(0, 2).Calc(new[] { 5.0, 7.0 }));
    }

    [Fact]
    public void InputScalerFitsTheTwoCalibrationPoints()
    {
        var scaler = new InputScaler(0, 0);
        scaler.SetMin(120, 9.5);
        scaler.SetMax(900, 2.5);
        // The fit is linear through the two points, and each target is divided by ten: 120 gives
        // 0.95, and 900 gives 0.25.
        Assert.Equal(0.95, scaler.ApplyScale(120), 9);
        Assert.Equal(0.25, scaler.ApplyScale(900), 9);
        // SetScale sets both calibration points in one call and must reproduce the same fit.
        scaler.SetScale(900, 120, 2.5, 9.5);
        Assert.Equal(0.95, scaler.ApplyScale(120), 9);
    }
}
