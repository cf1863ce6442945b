/*
 * Defines an exception type for configuration errors, with the standard Exception constructors
 * passed straight to the base class.
 */
using System;
using System.Runtime.Serialization;

namespace Talbenor.WML.FindIT.ConstraintServiceDefinition.Configuration
{
    [Serializable]
    class ConstraintServiceConfigException : Exception
    {
        public ConstraintServiceConfigException()
        {
        }

        public ConstraintServiceConfigException(string message)
            : base(message)
        {
        }

        /// <summary>
        /// Keeps the underlying error as innerException.
        /// </summary>
        public ConstraintServiceConfigException(string message, Exception innerException)
               : base(message, innerException)
        {
        }

        /// <summary>
        /// Paired with the Serializable attribute, this constructor lets a serialized instance be
        /// rebuilt.
        /// </summary>
        protected ConstraintServiceConfigException(SerializationInfo info, StreamingContext context)
                : base(info, context)
        {
        }
    }
}
