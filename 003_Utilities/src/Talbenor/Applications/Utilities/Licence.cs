/*
 * Checks a licence by making late-bound calls, through the C# runtime binder, on an object whose
 * type is known only at run time. CheckFor first invokes a member with two fixed strings, then
 * calls a check member with the caller's suffix and a message and tests its result with the
 * binder's true test. If that fails and a named environment variable holds non-blank text, it
 * invokes the first member again with a fixed string and the number 30, then with a string and
 * that variable's name, and repeats the check. Each call site is built on its first use and kept
 * in CallSiteCache for later calls.
 */
using System;
using System.Linq.Expressions;
using System.Runtime.CompilerServices;
using Microsoft.CSharp.RuntimeBinder;

namespace Talbenor.Applications.Utilities
{
    public class Licence
    {
        /// <summary>
        /// Read once when the class initialises and passed as the last argument of both check
        /// calls.
        /// </summary>
        private static readonly string WrongLaunchExceptionMessage = StringDecoder.DecodeString(1001762688);

        public static bool CheckFor(object sis, string licenceSuffix)
        {
            if (CallSiteCache.InvokeVoidSite == null)
            {
                CallSiteCache.InvokeVoidSite = CallSite<Action<CallSite, object, string, string>>.Create(
                    InvokeMemberBinder(CSharpBinderFlags.ResultDiscarded, StringDecoder.DecodeString(1001762707), ConstantArgumentFlags));
            }
            // The result is discarded; the two strings are bound as compile-time constants through
            // ConstantArgumentFlags.
            CallSiteCache.InvokeVoidSite.Target(CallSiteCache.InvokeVoidSite, sis, StringDecoder.DecodeString(1001762731), StringDecoder.DecodeString(1001762761));

            if (CallSiteCache.IsTrueCheckSite == null)
            {
                CallSiteCache.IsTrueCheckSite = CallSite<Func<CallSite, object, bool>>.Create(IsTrueBinder());
            }
            if (CallSiteCache.InvokeCheckSite == null)
            {
                CallSiteCache.InvokeCheckSite = CallSite<Func<CallSite, object, string, string, object>>.Create(
                    InvokeMemberBinder(CSharpBinderFlags.None, StringDecoder.DecodeString(1001762782), CSharpArgumentInfoFlags.UseCompileTimeType));
            }
            // The check member's result is typed object, so its truth is decided in the next step
            // instead of by a cast.
            object firstCheck = CallSiteCache.InvokeCheckSite.Target(CallSiteCache.InvokeCheckSite, sis, licenceSuffix, WrongLaunchExceptionMessage);
            // The IsTrue binder accepts a bool directly; any other type needs a true operator or a
            // conversion to bool, or the call throws at run time.
            if (CallSiteCache.IsTrueCheckSite.Target(CallSiteCache.IsTrueCheckSite, firstCheck))
            {
                return true;
            }

            // Reached only after the first check fails; a missing, empty or whitespace value skips
            // the second attempt and ends with false.
            string environmentVariable = Environment.GetEnvironmentVariable(StringDecoder.DecodeString(1001762795));
            if (!string.IsNullOrWhiteSpace(environmentVariable))
            {
                if (CallSiteCache.InvokeDaysSite == null)
                {
                    CallSiteCache.InvokeDaysSite = CallSite<Action<CallSite, object, string, int>>.Create(
                        InvokeMemberBinder(CSharpBinderFlags.ResultDiscarded, StringDecoder.DecodeString(1001762707), ConstantArgumentFlags));
                }
                // Same member name as the first void call, but the int argument needs its own site
                // with a different delegate type.
                CallSiteCache.InvokeDaysSite.Target(CallSiteCache.InvokeDaysSite, sis, StringDecoder.DecodeString(1001762581), 30);

                if (CallSiteCache.InvokeMessageSite == null)
                {
                    CallSiteCache.InvokeMessageSite = CallSite<Action<CallSite, object, string, string>>.Create(
                        InvokeMemberBinder(CSharpBinderFlags.ResultDiscarded, StringDecoder.DecodeString(1001762707), ConstantArgumentFlags));
                }
                // The last argument is the decoded environment variable name itself, not the value
                // read from it.
                CallSiteCache.InvokeMessageSite.Target(CallSiteCache.InvokeMessageSite, sis, StringDecoder.DecodeString(1001762731), StringDecoder.DecodeString(1001762795));

                if (CallSiteCache.IsTrueCheckTwoSite == null)
                {
                    CallSiteCache.IsTrueCheckTwoSite = CallSite<Func<CallSite, object, bool>>.Create(IsTrueBinder());
                }
                if (CallSiteCache.InvokeCheckTwoSite == null)
                {
                    CallSiteCache.InvokeCheckTwoSite = CallSite<Func<CallSite, object, string, string, object>>.Create(
                        InvokeMemberBinder(CSharpBinderFlags.None, StringDecoder.DecodeString(1001762782), CSharpArgumentInfoFlags.UseCompileTimeType));
                }
                // Uses sites separate from the first check, although the member name, flags and
                // arguments are the same.
                object secondCheck = CallSiteCache.InvokeCheckTwoSite.Target(CallSiteCache.InvokeCheckTwoSite, sis, licenceSuffix, WrongLaunchExceptionMessage);
                if (CallSiteCache.IsTrueCheckTwoSite.Target(CallSiteCache.IsTrueCheckTwoSite, secondCheck))
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Used for the void calls, whose trailing arguments are literals; the check calls pass
        /// licenceSuffix and a field, so they use UseCompileTimeType alone.
        /// </summary>
        private const CSharpArgumentInfoFlags ConstantArgumentFlags = CSharpArgumentInfoFlags.UseCompileTimeType | CSharpArgumentInfoFlags.Constant;

        /// <summary>
        /// Binds an instance call with three arguments: the receiver, whose type is resolved at run
        /// time, then two arguments with the given flags; null means no generic type arguments, and
        /// typeof(Licence) is the context for member access checks.
        /// </summary>
        private static CallSiteBinder InvokeMemberBinder(CSharpBinderFlags binderFlags, string memberName, CSharpArgumentInfoFlags argumentFlags)
        {
            return Binder.InvokeMember(binderFlags, memberName, null, typeof(Licence), new[]
            {
                CSharpArgumentInfo.Create(CSharpArgumentInfoFlags.None, null),
                CSharpArgumentInfo.Create(argumentFlags, null),
                CSharpArgumentInfo.Create(argumentFlags, null)
            });
        }

        /// <summary>
        /// Turns a dynamic value into bool the way an if statement on a dynamic expression does.
        /// </summary>
        private static CallSiteBinder IsTrueBinder()
        {
            return Binder.UnaryOperation(CSharpBinderFlags.None, ExpressionType.IsTrue, typeof(Licence), new[]
            {
                CSharpArgumentInfo.Create(CSharpArgumentInfoFlags.None, null)
            });
        }

        /// <summary>
        /// Fields start null and are filled by CheckFor on first use, so each site's binder and
        /// cached rules are reused on later calls.
        /// </summary>
        private static class CallSiteCache
        {
            public static CallSite<Action<CallSite, object, string, string>> InvokeVoidSite;

            public static CallSite<Func<CallSite, object, string, string, object>> InvokeCheckSite;

            public static CallSite<Func<CallSite, object, bool>> IsTrueCheckSite;

            public static CallSite<Action<CallSite, object, string, int>> InvokeDaysSite;

            public static CallSite<Action<CallSite, object, string, string>> InvokeMessageSite;

            public static CallSite<Func<CallSite, object, string, string, object>> InvokeCheckTwoSite;

            public static CallSite<Func<CallSite, object, bool>> IsTrueCheckTwoSite;
        }
    }
}
