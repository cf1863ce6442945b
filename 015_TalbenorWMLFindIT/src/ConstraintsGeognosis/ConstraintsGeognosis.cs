using System;

namespace Talbenor.WML.FindIT.ConstraintsGeognosis
{
	/// <summary>
	/// Exception thrown if the GeognosisIF encounters an unrecognised constraint (SIS) type.
	/// </summary>
	public class UnrecognisedSisTypeException : Exception
	{
		public UnrecognisedSisTypeException()
		{
		}

		public UnrecognisedSisTypeException(string message) : base(message)
		{
		}

		public UnrecognisedSisTypeException(string message, Exception innerException) : base(message, innerException)
		{
		}

		#region Serialisation
		/// <summary>
		/// The base class restores the message and inner exception from serialised data.
		/// </summary>
		protected UnrecognisedSisTypeException(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
			: base(info, context)
		{
		}
		#endregion
	}
	 
	/// <summary>
	/// Exception thrown if the client encounters a problem when querying Geognosis
	/// </summary>
	[Serializable()]
	public class GeognosisClientException : Exception
	{
		public GeognosisClientException()
		{
		}

		public GeognosisClientException(string message) : base(message)
		{
		}

		/// <summary>
		/// Keep the underlying query failure as InnerException so its cause is not lost.
		/// </summary>
		public GeognosisClientException(string message, Exception innerException) : base(message, innerException)
		{
		}

		#region Serialisation
		/// <summary>
		/// Used when deserialising; together with the Serializable attribute, lets the exception be
		/// rebuilt with its message and inner exception restored by the base class.
		/// </summary>
		protected GeognosisClientException(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
			: base(info, context)
		{
		}
		#endregion
	}
 
}
