/*
 * Turns a provider DbException into a TalbenorDbException or one of its subtypes. Interpret asks
 * the virtual RecogniseException whether the error is mapped. If it is, the type comes from
 * GetInterpretedType; if not, it falls back to the base type. CreateExceptionInstance then builds
 * that type from the original message, with the original exception as inner. Subclasses set
 * m_ProviderInvariants and m_Identifier in their constructors, and the base class recognises
 * nothing.
 */
using System;
using System.Data.Common;
using System.Reflection;

namespace Talbenor.DataAccess
{
    /// <summary>
    /// Base class for database exception interpreters.
    /// Implements IDbExceptionInterpreter
    /// </summary>
    public class DbExceptionInterpreter : IDbExceptionInterpreter
    {
        protected string[] m_ProviderInvariants;
        /// <summary>
        /// Property name that GetIdentifier reads by reflection; subclasses must set it before any
        /// call reaches GetIdentifier.
        /// </summary>
        protected string m_Identifier;

        public virtual string[] ProviderInvariants
        {
            get { return m_ProviderInvariants; }
        }

        public DbExceptionInterpreter()
        {
            m_ProviderInvariants = new string[0];
        }

        /// <summary>
        /// Unrecognised exceptions still come back wrapped as a plain TalbenorDbException, so
        /// callers never get the raw provider type from this method.
        /// </summary>
        public Exception Interpret(DbException ex)
        {
            Type t;

            if (RecogniseException(ex))
                t = GetInterpretedType(ex);
            else
                t = typeof(TalbenorDbException);
            return CreateExceptionInstance(t, ex);
        }

        protected T GetIdentifier<T>(DbException ex)
        {
            PropertyInfo p = ex.GetType().GetProperty(m_Identifier);
            if (p == null)
                throw new InvalidCastException("Expected identifier not present on passed DbException. Unable to cast to well-known Exception.");

            // The cast unboxes, so the property's runtime type must be exactly T (an int Number
            // read through GetIdentifier<int>); otherwise it throws InvalidCastException.
            return (T)p.GetValue(ex, null);
        }

        protected virtual Type GetInterpretedType(DbException ex)
        {
            return typeof(TalbenorDbException);
        }

        public virtual bool RecogniseException(DbException ex)
        {
            return false;
        }

        public Exception CreateExceptionInstance(Type exceptionType, DbException ex)
        {
            if(!exceptionType.IsSubclassOf(typeof(TalbenorDbException)) && exceptionType != typeof(TalbenorDbException))
                throw new ArgumentException("DbExceptionInterpreter can only create TalbenorDbException or derived classes.");

            // Requires a public (string, Exception) constructor on exceptionType, which each shown
            // subtype provides.
            return (Exception)Activator.CreateInstance(exceptionType, new object[] {ex.Message, ex});
        }
    }
}
