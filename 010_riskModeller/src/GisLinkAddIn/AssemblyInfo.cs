using System;
using System.Reflection;

namespace GisLinkAddIn
{
    public static class AssemblyInfo
    {
        /// <summary>
        /// The add-in's title (AssemblyTitle): the caption of its messages and part of its data folder's name.
        /// </summary>
        public static string Title
        {
            get { return GetMetadata<AssemblyTitleAttribute>()?.Title ?? Assembly.GetExecutingAssembly().GetName().Name; }
        }

        /// <summary>
        /// The add-in's company (AssemblyCompany), the first part of its data folder's name.
        /// </summary>
        public static string Company
        {
            get { return GetMetadata<AssemblyCompanyAttribute>()?.Company ?? ""; }
        }

        #region helper methods

        /// <summary>
        /// Returns the assembly metadata requested from the assembly metadata. {AssemblyCompanyAttribute}, etc
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <returns></returns>
        private static T GetMetadata<T>() where T : Attribute
        {
            Object[] attributes = Assembly.GetExecutingAssembly().GetCustomAttributes(typeof(T), true);

            if ((attributes == null) || (attributes.Length == 0))
            {
                return default(T);
            }

            return (T)attributes[0];
        }

        #endregion
    }
}
