/*
 * Validation result that records a success message under a key; it never turns IsSuccess false,
 * because IsSuccess only looks for failures.
 */
namespace JALBERIO.Setup.Stick.Validation
{
    public class SuccessResult : IResult
    {
        public string Key
        {
            get; private set;
        }

        public string Message
        {
            get;
            private set;
        }

        public SuccessResult(string Key, string Message)
        {
            this.Key = Key;
            this.Message = Message;
        }
    }
}
