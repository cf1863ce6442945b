using System;

namespace Talbenor.DataAccess
{
    /// <summary>
    /// Class for retrieving a result set.
    /// </summary>
    public abstract class ResultSet
    {
        /// <summary>
        /// Closes the result set.
        /// </summary>
        public abstract void Close();
        /// <summary>
        /// Reads the next result in the set
        /// </summary>
        /// <returns>
        /// Returns true if another row exists; false otherwise.
        /// </returns>
        public abstract bool Next();

        /// <summary>
        /// Retrieves the requested field from the result set.
        /// </summary>
        /// <returns>
        /// The requested value as an object.
        /// </returns>
        public abstract object Get(string field);

        /// <summary>
        /// Gets a value indicating whether the result set contains one or more rows.
        /// </summary>
        public abstract bool HasRows { get; }

        /// <summary>
        /// Determines whether the requested field has a value.
        /// </summary>
        /// <returns>
        /// Returns true if the requested field has a value; false otherwise.
        /// </returns>
        public virtual bool HasValue(string field)
        {
            // Only a null from Get counts as missing; a DBNull.Value from an implementation would
            // count as a value and break the typed getters' casts.
            return (Get(field) != null);
        }

        /// <summary>
        /// Gets a string from the result set
        /// </summary>
        public virtual string GetString(string field)
        {
            // A null field gives null; any non-string value throws InvalidCastException.
            return (string)Get(field);
        }

        /// <summary>
        /// Gets a 32bit integer from the result set
        /// </summary>
        /// <remarks>
        /// If the value retrieved is null, 0 will be returned.
        /// </remarks>
        public virtual Int32 GetInt(string field)
        {
            object o = Get(field);
            if (o == null)
                return 0;
            // Int16 is widened here because unboxing a boxed Int16 straight to Int32 throws.
            if (o is Int16)
                return (Int16)o;
            // Any other boxed type, such as Int64 or Decimal, throws InvalidCastException.
            return (Int32)o;
        }
        
        /// <summary>
        /// Gets a nullable 32bit integer from the result set
        /// </summary>
        public virtual Int32? GetNullableInt(string field)
        {
            object o = Get(field);
            if (o == null)
                return null;
            if (o is Int16)
                return (Int16)o;
            return (Int32)o;
        }

        /// <summary>
        /// Gets a 64bit integer from the result set
        /// </summary>
        /// <remarks>
        /// If the value retrieved is null, 0 will be returned.
        /// </remarks>
        public virtual Int64 GetLong(string field)
        {
            object o = Get(field);
            if (o == null)
                return 0;
            // Needs an exact boxed Int64; a boxed Int32 or Decimal throws InvalidCastException.
            return (Int64)o;
        }

        /// <summary>
        /// Gets a nullable 64bit integer from the result set
        /// </summary>
        public virtual Int64? GetNullableLong(string field)
        {
            object o = Get(field);
            if (o == null)
                return null;
            // Like GetLong, only a boxed Int64 unboxes; null maps to null rather than 0.
            return (Int64)o;
        }

        /// <summary>
        /// Gets a decimal from the result set as a double.
        /// </summary>
        /// <remarks>
        /// If the value retrieved is null, 0 will be returned.
        /// </remarks>
        public virtual double GetDouble(string field)
        {
            object o = Get(field);
            // 0f widens to 0.0 on return.
            if (o == null)
                return 0f;
            // Numeric columns often arrive as Decimal, which needs an explicit conversion; e.g.
            // 12.5m becomes 12.5. Very large decimals lose precision.
            if (o is Decimal)
                return (double)(Decimal)o;
            // Only a boxed double passes; a boxed float or int throws.
            return (double)o;
        }

        /// <summary>
        /// Gets a nullable decimal from the result set as a double.
        /// </summary>
        public virtual double? GetNullableDouble(string field)
        {
            object o = Get(field);
            if (o == null)
                return null;
            if (o is Decimal)
                return (double)(Decimal)o;
            return (double)o;
        }

        /// <summary>
        /// Gets a decimal from the result set as a float.
        /// </summary>
        /// <remarks>
        /// If the value retrieved is null, 0 will be returned.
        /// </remarks>
        public virtual float GetFloat(string field)
        {
            object o = Get(field);
            if (o == null)
                return 0f;
            // Decimal to float keeps about 7 significant digits, so 1234567.89m becomes about
            // 1234568f.
            if (o is Decimal)
                return (float)(Decimal)o;
            // Only a boxed float passes; a boxed double throws.
            return (float)o;
        }

        /// <summary>
        /// Gets a nullable decimal from the result set as a float.
        /// </summary>
        public virtual float? GetNullableFloat(string field)
        {
            object o = Get(field);
            if (o == null)
                return null;
            if (o is Decimal)
                return (float)(Decimal)o;
            return (float)o;
        }

        /// <summary>
        /// Gets a DateTime from the result set.
        /// </summary>
        /// <remarks>
        /// If the value retrieved is null, DateTime.MinValue will be returned.
        /// </remarks>
        public virtual DateTime GetDate(string field)
        {
            object o = Get(field);
            // MinValue stands for a missing date, so it cannot be told apart from a stored
            // MinValue.
            if (o == null)
                return DateTime.MinValue;
            return (DateTime)o;
        }

        /// <summary>
        /// Gets a nullable DateTime from the result set.
        /// </summary>
        public virtual DateTime? GetNullableDate(string field)
        {
            object o = Get(field);
            if (o == null)
                return null;
            return (DateTime)o;
        }

        /// <summary>
        /// Gets a bool from the result set.
        /// </summary>
        public virtual bool GetBool(string field)
        {
            object o = Get(field);
            // A missing value reads as false; use GetNullableBool to tell null from false.
            if (o == null)
                return false;
            // Needs a boxed bool; a numeric 0 or 1 column throws InvalidCastException.
            return (bool)o;
        }

        /// <summary>
        /// Gets a nullable bool from the result set.
        /// </summary>
        public virtual bool? GetNullableBool(string field)
        {
            object o = Get(field);
            if (o == null)
                return null;
            return (bool)o;
        }
    }
}
