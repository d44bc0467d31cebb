namespace LorriNo
{
    /// <summary>The handle on the admin (MMS) API that the scheduled update opens; it calls nothing on it.</summary>
    public class MMSAPICls
    {
    }
}
