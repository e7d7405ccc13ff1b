/// <summary>
/// Holds three separate strings, each read and replaced through its own get and set pair. The
/// constructor stores its arguments through the setters.
/// </summary>
internal sealed class StringBundle
{
    /// <summary>
    /// No value is checked, so null or empty strings are kept exactly as passed.
    /// </summary>
    private string firstText;
    private string secondText;
    private string thirdText;
    public StringBundle(string first, string second, string third)
    {
        SetFirstText(first);
        SetSecondText(second);
        SetThirdText(third);
    }

    public string GetFirstText()
    {
        return firstText;
    }
    public void SetFirstText(string value)
    {
        firstText = value;
    }

    public string GetSecondText()
    {
        return secondText;
    }
    public void SetSecondText(string value)
    {
        secondText = value;
    }

    public string GetThirdText()
    {
        return thirdText;
    }
    public void SetThirdText(string value)
    {
        thirdText = value;
    }
}
