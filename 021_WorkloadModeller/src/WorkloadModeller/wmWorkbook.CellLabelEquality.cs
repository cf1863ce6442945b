/*
 * Gives CellLabel value equality, so two labels match when their titles and counts match.
 */
#nullable disable
namespace WorkloadModeller
{
  public partial class wmWorkbook
  {
    private sealed partial class CellLabel
    {
      public override bool Equals(
        object obj)
      {
        if (obj == null)
          return false;
        // Requiring the same runtime type means the cast below always succeeds.
        if (this.GetType() != obj.GetType())
          return false;
        wmWorkbook.CellLabel other = (wmWorkbook.CellLabel) obj;
        return this.GetTitle() == other.GetTitle() && this.GetCount() == other.GetCount();
      }

      /// <summary>
      /// The hash depends only on the type, so equal labels always share a hash.
      /// </summary>
      public override int GetHashCode() => this.GetType().GetHashCode();
    }
  }
}
