using System;
using System.Windows.Forms;

namespace Talbenor.SIS.GisLink.Library
{
	// ========================================================================
	/// <summary>
	/// This class is the base class for all product bindings
	/// The delegates defined within this class provide a common set
	/// of delegates to all product bindings/SIS integrations
	/// 
	/// SisProduct provides a common set of shared behavior across
	/// all customer user interface experiences
	/// </summary>
	// ========================================================================
	public abstract class SisProduct : System.IDisposable
	{
        /// <summary>
		/// Factory method to create product bindings.
		/// </summary>
		///<param name="inArgs">Arguments.</param>
		public static SisProduct Create(object[] inArgs)
		{
			// Any failure in unpacking or construction, including a boxed value that is not an int
			// in slot 0 or 2, ends in the catch below, so callers must treat null as the only
			// failure signal.
			SisProduct product = null;
			try
			{
				// The argument layout is fixed: [0] product id, [1] client callback delegate, [2]
				// release mode. Both ids must be boxed ints, because unboxing to an enum type
				// directly would reject them.
				EProduct nProduct = (EProduct)(int)inArgs[0];
				Delegate dCallback = (Delegate)inArgs[1];
				EReleaseMode nMode = (EReleaseMode)(int)inArgs[2];
				switch(nProduct)
				{
					case EProduct.eProductDesktop:
						product = new Desktop(dCallback, nMode);
						break;
					case EProduct.eProductOcxUnlic:
						product = new ControlUnlicensed(dCallback, nMode);
						break;
					case EProduct.eProductOcxViewer:
						product = new ControlViewer(dCallback, nMode);
						break;
					case EProduct.eProductOcxManager:
						product = new ControlManager(dCallback, nMode);
						break;
					case EProduct.eProductOcxModeller:
						product = new ControlModeller(dCallback, nMode);
						break;
					default:
						//Warn the customer the integration specified is invalid
					    try
					    {
						    // The temporary binding is built and released at once, and anything it
						    // throws is ignored, so an unknown product id still returns null.
						    product = new ControlUnlicensed(dCallback, nMode);
						    product.Dispose();
					    }
					    catch(System.Exception)
					    {
					    }
					    product = null;
						break;
				}
			}
			catch(System.Exception error)
			{
				error.ToString();
			}
			return product;
		}

		// --------------------------------------------------------------------
		/// <summary>
		/// Control class of a command that works on the selected items.
		/// </summary>
		// --------------------------------------------------------------------
		public const string TextSelect = "Select";

		// --------------------------------------------------------------------
		/// <summary>
		/// Determine if the control should re-activate the instance when the mode command is completed.
		/// </summary>
		// --------------------------------------------------------------------
		public bool ActivateOnRelease
		{
			get
			{
				// Only eReleaseModeNormal reads as true; every other mode reads as false, even one
				// that the setter can never produce.
				return m_mode == EReleaseMode.eReleaseModeNormal;
			}
			set
			{
				// true maps to eReleaseModeNormal and false to eReleaseModeReActivateAfterModeEnd.
				// The value takes effect when Dispose passes the mode to Release.
				m_mode = (value)?EReleaseMode.eReleaseModeNormal:EReleaseMode.eReleaseModeReActivateAfterModeEnd;
			}
		}

		// --------------------------------------------------------------------
		/// <summary>
		/// Constructor.
		/// </summary>
		///<param name="inCallback">Callback method client as a SIS callback.</param>
		/// <param name="inMode">Closing mode. This defines alternative ways of closing the form (eg. may allow the form to be reactivated after normal closing).</param>
		// --------------------------------------------------------------------
		internal SisProduct(System.Delegate inCallback, 
						  EReleaseMode inMode)
		{
			m_callback = new SisCallback(inCallback);
			m_mode = inMode;
		}

		// --------------------------------------------------------------------
		/// <summary>
		/// Destructor calls Dispose().
		/// </summary>
		// --------------------------------------------------------------------
		~SisProduct()
		{
			// Reaches Release only if Dispose has not already run, because Dispose clears
			// m_callback.
			Dispose();
		}

		// --------------------------------------------------------------------
		/// <summary>
		/// Releases the object instance by calling Release() on the callback handle.
		/// </summary>
		// --------------------------------------------------------------------
		public void Dispose()
		{
			if(m_callback != null)
				m_callback.Release(m_mode);
			// Clearing the handle makes repeated Dispose calls harmless. Afterwards every Do* call
			// that needs the callback throws NullReferenceException.
			m_callback = null;
		}


		// --------------------------------------------------------------------
		/// <summary>
		/// Executes a callback method.
		/// </summary>
		/// <param name="inName">Function name.</param>
		/// <param name="inArgs">Parameters.</param>
		// --------------------------------------------------------------------
		protected void DoExecute(string inName, params object[] inArgs)
		{
			if(m_callback == null)
				throw new System.NullReferenceException();
			m_callback.Execute(inName, inArgs);
		}


		// --------------------------------------------------------------------
		/// <summary>
		/// Gets the current callback argument.
		/// </summary>
		/// <returns>The argument type.</returns>
		/// <seealso cref="EMsgArg"/>
		// --------------------------------------------------------------------
		private int DoGetArg()
		{
			if(m_callback == null)
				throw new System.NullReferenceException();
			return m_callback.GetArg();
		}

		// --------------------------------------------------------------------
		/// <summary>
		/// Get the current argument as a position.
		/// </summary>
		/// <param name="x">X-coordinate of the point, if return value is non-zero.</param>
		/// <param name="y">Y-coordinate of the point, if return value is non-zero.</param>
		/// <param name="z">Z-coordinate of the point, if return value is non-zero.</param>
		/// <returns>Non-zero when a position was read, zero when the arguments ran out.</returns>
		/// <seealso cref="EMsgArg"/>
		// --------------------------------------------------------------------
		protected int DoGetPos(out double x, out double y, out double z)
		{
			// msgType never changes, so running out of arguments always yields the eMsgArgEof
			// value, and a position yields -1.
			int msgType = (int)EMsgArg.eMsgArgEof;
            x = y = z = 0.0;
            while(true)
            {
                int argType = DoGetArg();
			    switch(argType)
			    {
			    // Each DoGetArg call consumes one argument. Non-position arguments, and position
			    // arguments whose text is empty, are passed over until a position or the end is
			    // found.
			    case (int)EMsgArg.eMsgArgEof: //no more arguments
				    return msgType;
			    case (int)EMsgArg.eMsgArgPos: //we have a position argument!
				    string str = DoGetStrDynamic((int)EObjectType.eObjectTypeMap, 0, "_ArgPos$");
				    if(!str.Equals(""))
				    {
					    DoSplitPos(out x, out y, out z, str);
					    return -1;
				    }
				    break;
			    default: //skip parameters
				    break;
			    }
            }
		}

		/// <summary>
		/// Get the current argument as a position.
		/// </summary>
		/// <param name="x">X-coordinate of the point, if return value is non-zero.</param>
		/// <param name="y">Y-coordinate of the point, if return value is non-zero.</param>
		/// <param name="z">Z-coordinate of the point, if return value is non-zero.</param>
		/// <returns>One of the following values, from EMsgArg.</returns>
		/// <seealso cref="EMsgArg"/>
		// --------------------------------------------------------------------
		protected int DoGetPosEx(out double x, out double y, out double z)
		{
			int msgArg;
			x = y = z = 0.0;
			while(true)
			{
				// Unlike DoGetPos, this returns the argument type itself: the eMsgArgPos value on
				// success, or the terminating value 0 to 2.
				msgArg = DoGetArg();
				switch(msgArg)
				{
					case (int)EMsgArg.eMsgArgPos: //we have a position argument!
						string str = DoGetStrDynamic((int)EObjectType.eObjectTypeMap, 0, "_ArgPos$");
						if(!str.Equals(""))
						{
							DoSplitPos(out x, out y, out z, str);
							return msgArg;
						}
						break;
					default:
						if(msgArg >= 0 && msgArg <= 2) //no more arguments, or the operation cannot continue
							return msgArg;
						break; //skip parameters
				}
			}
		}

		// --------------------------------------------------------------------
		/// <summary>
		/// Client function definition.
		/// </summary>
		// --------------------------------------------------------------------
		private delegate string GetStrDelegate(int objectType, int nObject, string propertyName);

		// --------------------------------------------------------------------
		/// <summary>
		/// Gets a string value for the specified object type, object reference and property name key.
		/// </summary>
		/// <param name="objectType">Object type to refer to.</param>
		/// <param name="nObject">Object reference to refer to.</param>
		/// <param name="propertyName">Property name to retrieve.</param>
		/// <seealso cref="EObjectType"/>
		// --------------------------------------------------------------------
		private string DoGetStrDynamic(int objectType, int nObject, string propertyName)
		{
			// The delegate is bound once and cached. If binding fails, nothing is cached, so every
			// later call retries and throws NotSupportedException.
			if(m_dGetStr == null)
			{
                try
                {
                    // Binds to an instance method named GetStr with the signature (int, int,
                    // string) returning string, looked up on the runtime type of this object.
                    m_dGetStr = (GetStrDelegate)Delegate.CreateDelegate(typeof(GetStrDelegate), this, "GetStr");	//note: dynamically provided method
                }
                catch(System.Exception error)
                {
                    error.ToString();
                }
				if(m_dGetStr == null)
					throw new System.NotSupportedException();
			}
			return m_dGetStr(objectType, nObject, propertyName);
		}

		// --------------------------------------------------------------------
		/// <summary>
		/// Executes a method for which a return value is expected.
		/// </summary>
		/// <param name="inName">Function name.</param>
		/// <param name="inArgs">Parameters.</param>
		/// <returns>Object function return value.</returns>
		// --------------------------------------------------------------------
		protected object DoRequest(string inName, params object[] inArgs)
		{
			if(m_callback == null)
				throw new System.NullReferenceException();
			return m_callback.Request(inName, inArgs);
		}

		// --------------------------------------------------------------------
		/// <summary>
		/// Brings the specified form to the foreground.
		/// </summary>
		/// <param name="hWndForm">Window handle of the form to be activated.</param>
		// --------------------------------------------------------------------
		protected void DoSetForegroundWindow(IntPtr hWndForm)
		{
			if(m_callback == null)
				throw new System.NullReferenceException();
			m_callback.SetForegroundWindow(hWndForm);
		}

		// --------------------------------------------------------------------
		/// <summary>
		/// Splits an extent argument string into a format (min_x, min_y, min_z, max_x, max_y, max_z).
		/// </summary>
		/// <param name="x1">Minimum x value.</param>
		/// <param name="y1">Minimum y value.</param>
		/// <param name="z1">Minimum z value.</param>
		/// <param name="x2">Maximum x value.</param>
		/// <param name="y2">Maximum y value.</param>
		/// <param name="z2">Maximum z value.</param>
		/// <param name="ext">Extents string in the format (min_x,min_y,min_z,max_x,max_y,max_z).</param>
		/// <returns>Non-zero on success, zero on error.</returns>
		// --------------------------------------------------------------------
		protected int DoSplitExtent(out double x1, out double y1, out double z1, out double x2, out double y2, out double z2, string ext)
		{			
			// Return convention: -1 on success, 0 on failure. Fields parsed before a failure keep
			// their values, and the rest stay 0.
			x1 = y1 = z1 = x2 = y2 = z2 = 0.0;
			try
			{
				// c <= 0 rejects both a missing comma and an empty field. For example, ",2,..."
				// fails at once.
				int c = ext.IndexOf(',');
				if(c <= 0) 
                    return 0;
				string str = ext.Substring(0, c);                
				x1 = Convert.ToDouble(str);
				ext = ext.Substring(c + 1);
				c = ext.IndexOf(',');
				if(c <= 0) 
                    return 0;
				str = ext.Substring(0, c);
				y1 = Convert.ToDouble(str);
				ext = ext.Substring(c + 1);
				c = ext.IndexOf(',');
				if(c <= 0) return 0;
				str = ext.Substring(0, c);
				z1 = Convert.ToDouble(str);
				ext = ext.Substring(c + 1);
				c = ext.IndexOf(',');
				if(c <= 0) return 0;
				str = ext.Substring(0, c);
				x2 = Convert.ToDouble(str);
				ext = ext.Substring(c + 1);
				c = ext.IndexOf(',');
				if(c <= 0) return 0;
				str = ext.Substring(0, c);
				y2 = Convert.ToDouble(str);
				ext = ext.Substring(c + 1);
				// The last field takes the rest of the string, so a seventh field leaves a comma
				// in it, and the parse fails with 0. For example, "1.5,2,0,10,20,0" gives x1=1.5,
				// y1=2, z1=0, x2=10, y2=20, z2=0 and returns -1.
				z2 = Convert.ToDouble(ext);
				return -1;
			}
			catch(Exception)
			{
				return 0;
			}
		}

		// --------------------------------------------------------------------
		/// <summary>
		/// Splits a position argument string into a format (x, y, z).
		/// </summary>
		/// <param name="x">Minimum x value.</param>
		/// <param name="y">Minimum y value.</param>
		/// <param name="z">Minimum z value.</param>
		/// <param name="pos">Position string in the format (x,y,z).</param>
		/// <returns>Non-zero on success, zero on error.</returns>
		// --------------------------------------------------------------------
		protected int DoSplitPos(out double x, out double y, out double z, string pos)
		{			
			x = y = z = 0.0;
			try
			{
				// A null pos ends in the catch and returns 0. For example, "10,20,5" gives x=10,
				// y=20, z=5 and returns -1, while "10,20" fails on the missing second comma.
				int c = pos.IndexOf(',');
				if(c <= 0) return 0;
				string str = pos.Substring(0, c);
				x = Convert.ToDouble(str);
				pos = pos.Substring(c + 1);
				c = pos.IndexOf(',');
				if(c <= 0) return 0;
				str = pos.Substring(0, c);
				y = Convert.ToDouble(str);
				pos = pos.Substring(c + 1);
				z = Convert.ToDouble(pos);
				return -1;
			}
			catch(Exception)
			{
				return 0;
			}
		}
		private SisCallback m_callback;
		private EReleaseMode m_mode;

		private GetStrDelegate m_dGetStr;
	}
}
