/*
 * Pairs a database command with a free-text annotation; both properties are settable and stored as
 * passed, with no checks.
 */
using System.Data.Common;

namespace Talbenor.GisLink.Common.Data.Db
{
    public class AnnotatedDbCommand
    {
        public DbCommand Command { get; set; }
        public string Annotation { get; set; }

        public AnnotatedDbCommand(DbCommand cmd, string annotation)
        {
            this.Command = cmd;
            this.Annotation = annotation;
        }
    }
}
