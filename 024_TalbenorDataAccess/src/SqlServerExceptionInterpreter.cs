/*
 * Claims three provider invariant names and keys errors on the Number property. It follows the
 * same recognise-then-lookup flow as the Oracle interpreter, but its map holds no entries.
 */
using System;
using System.Data.Common;
using System.Collections.Generic;

namespace Talbenor.DataAccess
{
    /// <summary>
    /// SQL Server exceptions.
    /// Implements IDbExceptionInterpreter
    /// </summary>
    public class SqlServerExceptionInterpreter : DbExceptionInterpreter
    {
        private Dictionary<int, Type> m_ExceptionMap;

        public SqlServerExceptionInterpreter()
        {
            m_ProviderInvariants = new string[] { "sqloledb", "msdasql", "system.data.sqlclient" };
            m_Identifier = "Number";

            // Empty map: every exception is unrecognised and is wrapped as a plain
            // TalbenorDbException.
            m_ExceptionMap = new Dictionary<int, Type>();
        }

        protected override Type GetInterpretedType(DbException ex)
        {
            int number = GetIdentifier<int>(ex);
            return LookupInterpretedType(number);
        }

        private Type LookupInterpretedType(int id)
        {
            return m_ExceptionMap[id];
        }

        public override bool RecogniseException(DbException ex)
        {
            // This still reads Number by reflection, so an exception without that property throws
            // InvalidCastException even though the map is empty.
            int number = GetIdentifier<int>(ex);
            return m_ExceptionMap.ContainsKey(number);
        }
    }
}
