/*
 * Validation response that holds a set of results keyed by Key, plus a variant that also carries
 * content.
 */
using System.Collections.Generic;
using System.Linq;

namespace JALBERIO.Setup.Stick.Validation
{
    public class ResponseModelBase
    {
        public ResponseModelBase()
        {
            // Results with equal Keys count as the same item, so adding a second result for a key
            // keeps the first and drops the new one.
            Results = new HashSet<IResult>(new LambdaComparer<IResult>((x, y) => x.Key == y.Key));
        }

        public ResponseModelBase(ResponseModelBase response)
        {
            // Shares the other response's set instead of copying it, so later additions show up in
            // both.
            Results = response.Results;
        }

        public virtual bool IsSuccess
        {
            get
            {
                return !Results.OfType<FailedResult>().Any();
            }
        }

        public HashSet<IResult> Results { get; private set; }
    }

    public class ResponseModelWithContent<T> : ResponseModelBase
    {
        public T Content
        {
            get;
            set;
        }

        public ResponseModelWithContent()
        { }

        public ResponseModelWithContent(ResponseModelBase response) : base(response)
        {
        }

        public ResponseModelWithContent(T Content)
        {
            this.Content = Content;
        }
    }
}
