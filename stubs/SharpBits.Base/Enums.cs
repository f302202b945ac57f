// Stand-in for SharpBits.Base (not served): the enumerations of BITS jobs.
namespace SharpBits.Base
{
    public enum JobState
    {
        Queued,
        Connecting,
        Transferring,
        Suspended,
        Error,
        TransientError,
        Transferred,
        Acknowledged,
        Cancelled
    }

    public enum JobType
    {
        Download,
        Upload,
        UploadReply
    }

    public enum JobPriority
    {
        Foreground,
        High,
        Normal,
        Low
    }

    public enum JobOwner
    {
        CurrentUser,
        AllUsers
    }
}
