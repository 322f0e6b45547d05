/*
 * Matches setup command-line arguments against declared parameters and writes their values into
 * the engine. Map first validates: no Id is declared twice, no switch is repeated, and every
 * required switch is present. It then walks the args, pairing each "/id" with the following
 * argument. When no argument follows, or the next one is another switch, the id gets "True"
 * instead. StringParameter stores each result as an engine string variable under its Id.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace JALBERIO.Setup.Stick.CommandLine
{
    public class ParameterCollection : List<IParameter>
    {
        private const string IDPREFIX = "/";

        private IEngine engine;

        public ParameterCollection(IEngine engine)
        {
            this.engine = engine;
        }

        // Based on the array of args passed in, initialize the corresponding Parameter in the collection.
        public void Map(string[] args)
        {
            CheckForDuplicatesInCollection();
            CheckForDuplicateArgs(args);
            CheckForRequiredFlags(args);
            for (int i = 0; i < args.Length; i++)
            {
                // Lookup ignores case, because the id is lowercased here and each Id is lowercased
                // before comparing.
                string id = RemoveIdPrefix(args[i]).ToLower();
                IParameter mappedParameter = this.SingleOrDefault(x => x.Id.ToLower() == id);
                if (mappedParameter != null)
                {
                    // Removing the match lets each parameter map at most once, so after Map the
                    // collection holds only the parameters that were never matched.
                    this.Remove(mappedParameter);
                    // Example: {"/A", "/B", "x"} gives A "True", because the next argument is a
                    // switch. B then gets "x", and i skips past the consumed value.
                    if (i + 1 >= args.Length)
                        mappedParameter.PerformMapping(this.engine, bool.TrueString);
                    else if (args[i + 1].StartsWith(IDPREFIX))
                        mappedParameter.PerformMapping(this.engine, bool.TrueString);
                    else
                        mappedParameter.PerformMapping(this.engine, args[i += 1]);
                }
                else
                    throw new UndefinedParameterException(id);
            }
        }

        private void CheckForDuplicatesInCollection()
        {
            // Groups by exact Id and throws for the first Id that is declared more than once.
            foreach (string result in this.GroupBy(x => x.Id)
                                          .Where(x => x.Count() > 1)
                                          .Select(x => x.Key))
            {
                throw new DuplicateParameterInCollection(result);
            }
        }

        private void CheckForDuplicateArgs(string[] args)
        {
            // Only arguments starting with "/" count, compared as whole strings with case kept, so
            // "/Dir" and "/dir" do not count as duplicates here.
            foreach (string result in args.Where(x => x.StartsWith(IDPREFIX))
                                          .GroupBy(x => x)
                                          .Where(x => x.Count() > 1)
                                          .Select(x => x.Key))
            {
                throw new DuplicateParameterException(result);
            }
        }

        private void CheckForRequiredFlags(string[] args)
        {
            foreach(IParameter required in this.Where(x => x.IsRequired))
            {
                // The presence check is an exact, case-sensitive match on "/" plus Id, unlike the
                // case-insensitive lookup in Map.
                if (!args.Contains(IDPREFIX + required.Id))
                    throw new MissingRequiredParameterException(required.Id);
            }
        }

        public static string RemoveIdPrefix(string idWithPrefix)
        {
            // Removes every "/", not only the leading one: "/a/b" becomes "ab".
            return idWithPrefix.Replace(IDPREFIX, "");
        }
    }

    public class StringParameter : IParameter
    {
        public string Id { get; private set; }
        public bool IsRequired { get; private set; }
        /// <summary>
        /// When false, the switch must be given a value rather than used as a bare flag.
        /// </summary>
        private readonly bool optional;

        // Prefer to only initialize with id, instead of mapping to the engine, if possible.
        public StringParameter(string Id, bool IsRequired = false, bool optional = true)
        {
            this.Id = Id;
            this.IsRequired = IsRequired;
            this.optional = optional;
        }

        public void PerformMapping(IEngine engine, string value)
        {
            // The variable name keeps Id's case. A flag arrives here as "True".
            // A switch whose value is not optional must not come as a flag.
            if (!this.optional && value == bool.TrueString)
                throw new MissingRequiredParameterException(this.Id);
            engine.StringVariables[this.Id] = value;
        }
    }
}
