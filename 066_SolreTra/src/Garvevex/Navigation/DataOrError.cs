/*
 * Holds either a value of T or an error of E, and isError tells which one. Encode writes whichever
 * side is held between an opening and a closing context tag: 0 for data, 1 for error. Decode peeks
 * for the error tag first and otherwise expects the data tag, using the default encoder for E or T
 * in between. Equality and hashing look only at the side that is held.
 */
using System;
using SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.Navigation
{
    /// <summary>
    /// Either a value or the error that stands in its place: the value goes in context tag 0, the
    /// error in context tag 1.
    /// </summary>
    public sealed class DataOrError<T, E> : IEquatable<DataOrError<T, E>>
    {
        private const byte TagData = 0;
        private const byte TagError = 1;

        /// <summary>
        /// Only the error constructor sets this. The data constructor leaves it false, and the
        /// unused side keeps its default.
        /// </summary>
        private readonly bool isError;
        private readonly T data;
        private readonly E error;

        public DataOrError(T data)
        {
            this.data = data;
        }

        public DataOrError(E error)
        {
            this.error = error;
            this.isError = true;
        }

        public T Data => data;

        public E Error => error;

        public void Encode(BACnetWriter writer)
        {
            if (isError)
            {
                writer.WriteOpenCS(TagError);
                BACnetEncoder.GetDefault<E>().Encode(error, writer);
                writer.WriteCloseCS(TagError);
            }
            else
            {
                writer.WriteOpenCS(TagData);
                BACnetEncoder.GetDefault<T>().Encode(data, writer);
                writer.WriteCloseCS(TagData);
            }
        }

        public static DataOrError<T, E> Decode(BACnetReader reader)
        {
            // After the peek, the open tag is still read explicitly. Any input that is not an
            // error is treated as data, and reading it expects tag 0.
            if (reader.PeekForOpenCS(TagError))
            {
                reader.ReadOpenTag(TagError);
                var result = new DataOrError<T, E>(BACnetEncoder.GetDefault<E>().Decode(reader));
                reader.ReadCloseTag(TagError);
                return result;
            }

            reader.ReadOpenTag(TagData);
            var value = new DataOrError<T, E>(BACnetEncoder.GetDefault<T>().Decode(reader));
            reader.ReadCloseTag(TagData);
            return value;
        }

        public bool Equals(DataOrError<T, E> other)
        {
            // isError is checked first, so a data instance never equals an error instance, even
            // when both held values are default.
            return other != null && isError == other.isError
                && (isError ? Equals(error, other.error) : Equals(data, other.data));
        }

        public override bool Equals(object obj)
        {
            return Equals(obj as DataOrError<T, E>);
        }

        public override int GetHashCode()
        {
            // A null held value hashes as isError's hash, so null data and a null error still hash
            // differently.
            object value = isError ? (object)error : data;
            return value == null ? isError.GetHashCode() : value.GetHashCode();
        }
    }
}
