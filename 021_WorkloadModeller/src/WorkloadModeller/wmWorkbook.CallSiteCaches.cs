/*
 * Holds dynamic call sites as static fields in two nested caches, so a site made once is reused by
 * every wmWorkbook instance. The fields start null and must be assigned before they are first
 * invoked.
 */
using System;
using System.Runtime.CompilerServices;
using Microsoft.Office.Interop.Excel;

namespace WorkloadModeller
{
    public partial class wmWorkbook
    {
        /// <summary>
        /// The dynamic call sites wmWorkbook.HeadingsAndBorders binds on first use and then reuses.
        /// </summary>
        private static class HeadingCallSiteCache
        {
            public static CallSite<Func<CallSite, object, string, object>> bvb, bvc, bvd, bve, bvf, bvg, bvh, bvj, bvl, bvn;
            /// <summary>
            /// These sites take an Excel Constants value where the others take a string.
            /// </summary>
            public static CallSite<Func<CallSite, object, Constants, object>> bvi, bvk, bvm, bvo;
        }

        private static class ColumnCallSiteCache
        {
            public static CallSite<Func<CallSite, object, object>> GetColumnMember;
            public static CallSite<Func<CallSite, Type, object, object>> InvokeConvert;
            /// <summary>
            /// Its delegate returns int, so this site converts the dynamic result to an integer.
            /// </summary>
            public static CallSite<Func<CallSite, object, int>> ConvertToInt;
            public static CallSite<Func<CallSite, object, object, object>> SetFirstColumnMember, SetPeriodColumnMember;
        }
    }
}
