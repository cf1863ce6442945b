using System;
using System.Reflection;

namespace GisLinkAddIn
{
    public static class AssemblyInfo
    {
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
