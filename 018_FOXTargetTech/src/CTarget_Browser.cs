namespace FOXTargetTech
{
    /// <summary>
    /// The browser target that CTarget_Helper holds as TargetBrowser; the files built so far only
    /// pass it on.
    /// </summary>
    public class CTarget_Browser
    {
    }
}
