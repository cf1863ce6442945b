using System;

namespace Talbenor.SIS.GisLink.Library
{
	/// <summary>
	/// Each public method packs its parameters, in signature order, into an object array and passes
	/// it with a fixed entry name to the base class. Setters and DoCommand go through DoExecute and
	/// return nothing, while CanDoCommand goes through DoRequest to get a result.
	/// </summary>
	public class ControlUnlicenced : SisProduct
	{
		public void SetFlt(int objectType, int nObject, string propertyName, double value)
		{
			string entryName = "GisSetFlt";
			// The value is boxed into the array after object type, object index and property name.
			object[] args = new object[]
			{
				objectType,
				nObject,
				propertyName,
				value
			};
			DoExecute(entryName, args);
		}

		public void SetInt(int objectType, int nObject, string propertyName, int value)
		{
			string entryName = "GisSetInt";
			object[] args = new object[]
			{
				objectType,
				nObject,
				propertyName,
				value
			};
			DoExecute(entryName, args);
		}

		public void SetProfileStr(string propertyName, string value)
		{
			string entryName = "GisSetProfileStr";
			object[] args = new object[]
			{
				propertyName,
				value
			};
			DoExecute(entryName, args);
		}

		/// <summary>
		/// Unlike the typed setters, the value is passed as whatever object the caller supplied,
		/// with no conversion here.
		/// </summary>
		public void SetProperty(int objectType, int nObject, string propertyName, object value)
		{
			string entryName = "GisSetProperty";
			object[] args = new object[]
			{
				objectType,
				nObject,
				propertyName,
				value
			};
			DoExecute(entryName, args);
		}

		public void SetStr(int objectType, int nObject, string propertyName, string value)
		{
			string entryName = "GisSetStr";
			object[] args = new object[]
			{
				objectType,
				nObject,
				propertyName,
				value
			};
			DoExecute(entryName, args);
		}

		public void DoCommand(string comname)
		{
			string entryName = "GisDoCommand";
			object[] args = new object[]
			{
				comname
			};
			DoExecute(entryName, args);
		}

		public int CanDoCommand(string comname)
		{
			// Unlike the other entry names, this one ends in a percent sign and is sent exactly as
			// written.
			string entryName = "GisCanDoCommand%";
			object[] args = new object[]
			{
				comname
			};
			// This unboxing cast needs DoRequest to return a boxed int, so a null or any other
			// type throws here.
			return (int)DoRequest(entryName, args);
		}

		/// <summary>
		/// Being internal, only code in this assembly can create instances, and the callback and
		/// mode go straight to SisProduct.
		/// </summary>
		internal ControlUnlicenced(Delegate inCallback, EReleaseMode inMode) : base(inCallback, inMode)
		{
		}
	}
}
