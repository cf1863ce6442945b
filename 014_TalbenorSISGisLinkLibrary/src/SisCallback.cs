/*
 * Forwards every request from the menu and application classes to the host through one delegate.
 * Each call is packed as an integer code from ECallback, a dispatch object and an argument array.
 * The typed methods differ only in which code they send and what they put in the other two slots.
 */
using System;
using System.Reflection;

namespace Talbenor.SIS.GisLink.Library
{
    /// <summary>
    /// A class wrapping the underlying callback delegate to the host application.
    /// </summary>
    internal sealed class SisCallback
    {
        /// <summary>
        /// Set once in the constructor and never null afterwards, because a null delegate makes the
        /// constructor throw.
        /// </summary>
        private Delegate m_callback;

        public SisCallback(Delegate inCallback)
        {
            m_callback = inCallback;
            if (m_callback == null)
            {
                throw new NullReferenceException();
            }
        }

        internal Object Invoke(ECallback inCallback, Object inDispatch, Object[] inParams)
        {
            // The enum is cast to int so the host receives a plain integer code as the first
            // argument.
            Object[] pvtargs = new object[] { (int)inCallback, inDispatch, inParams};
            try
            {
                return m_callback.DynamicInvoke(pvtargs);
            }
            catch (TargetInvocationException tie)
            {
                // DynamicInvoke wraps any exception thrown by the host in
                // TargetInvocationException. Rethrowing the inner one lets callers, such as the
                // Image setter, catch GisLinkException directly.
                throw tie.InnerException;
            }
        }

        public void Execute(String inName, params Object[] inArgs)
        {
            Invoke(ECallback.eCallbackExecute, inName, inArgs);
        }

        public Int32 GetArg()
        {
            // The host's reply is unboxed as an int, so a null or non-int reply makes this throw.
            return (Int32)Invoke(ECallback.eCallbackGetArg, null, null);
        }

        public void OnControlAdded(ISisUIControl inItem, Delegate inOnClickDelegate, EControl inControl)
        {
            Object[] args = new object[] { inOnClickDelegate, (int)inControl };
            Invoke(ECallback.eCallbackControlAdded, inItem, args);
        }

        public void OnControlModified(ISisUIControl inItem, EControlChange inChange)
        {
            Object[] pvtargs = new object[] { (int)inChange };
            Invoke(ECallback.eCallbackControlModified, inItem, pvtargs);
        }

        public void OnControlRemoved(ISisUIControl inItem)
        {
            Invoke(ECallback.eCallbackControlRemoved, inItem, null);
        }

        public void OnTriggerAdded(String inTrigger, Delegate inTriggerExecuteDelegate)
        {
            Object[] args = new object[] { inTriggerExecuteDelegate };
            Invoke(ECallback.eCallbackTriggerAdded, inTrigger, args);
        }

        public void OnTriggerRemoved(String inTrigger)
        {
            Invoke(ECallback.eCallbackTriggerRemoved, inTrigger, null);
        }

        public void Release(EReleaseMode inMode)
        {
            // Here the dispatch slot carries the release mode as an int rather than an object.
            Invoke(ECallback.eCallbackRelease, (int)inMode, null);
        }

        public Object Request(String inName, Object[] inArgs)
        {
            return Invoke(ECallback.eCallbackRequest, inName, inArgs);
        }

        public void SetForegroundWindow(IntPtr hWndForm)
        {
            Invoke(ECallback.eCallbackSetFgWnd, hWndForm, null);
        }

        public Object Takeover(EProduct inProduct)
        {
            return Invoke(ECallback.eCallbackTakeover, (int)inProduct, null);
        }
    }
}
