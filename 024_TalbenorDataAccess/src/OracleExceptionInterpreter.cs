/*
 * Maps Oracle provider errors to TalbenorDbException subtypes by the integer Number property,
 * using a fixed table. RecogniseException and GetInterpretedType each read that number and consult
 * the same map.
 */
using System;
using System.Data.Common;
using System.Collections.Generic;

namespace Talbenor.DataAccess
{
    /// <summary>
    /// Oracle database exceptions.
    /// Implements IDbExceptionInterpreter
    /// </summary>
    public class OracleExceptionInterpreter : DbExceptionInterpreter
    {
        private Dictionary<int, Type> m_ExceptionMap;

        public OracleExceptionInterpreter()
        {
            m_ProviderInvariants = new string[] { "oracle.manageddataaccess", "system.data.oracleclient" };
            m_Identifier = "Number";

            // Any number missing from this table is wrapped as a plain TalbenorDbException by
            // Interpret.
            m_ExceptionMap = new Dictionary<int, Type>() {
                { 1017, typeof(DatabaseLoginException) },
                { 1435, typeof(DatabaseLoginException) },

                { 942, typeof(QueryInvalidSchemaException) },
                { 904, typeof(QueryInvalidSchemaException) },

                { 1427, typeof(QueryInvalidOutputException) }
            };
        }

        protected override Type GetInterpretedType(DbException ex)
        {
            int number = GetIdentifier<int>(ex);
            return LookupInterpretedType(number);
        }

        private Type LookupInterpretedType(int exceptionNumber)
        {
            // The indexer throws KeyNotFoundException on an unmapped number; Interpret calls it
            // only after ContainsKey has returned true.
            return m_ExceptionMap[exceptionNumber];
        }

        public override bool RecogniseException(DbException ex)
        {
            int number = GetIdentifier<int>(ex);
            return m_ExceptionMap.ContainsKey(number);
        }
    }
}
