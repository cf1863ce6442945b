internal static partial class AppUtilities
{
    private sealed partial class EntryCollection
    {
        internal sealed partial class Entry
        {
            /// <summary>
            /// Returns the stored name as it is; GetLength below does the same for the stored
            /// length.
            /// </summary>
            public string GetName()
            {
                return name;
            }

            public double GetLength()
            {
                return length;
            }
        }
    }
}

namespace WorkloadModeller
{
    public partial class FormCapacities
    {
        private sealed partial class CapacityItem
        {
            /// <summary>
            /// A containing class cannot reach private members of its nested class, so this
            /// accessor gives FormCapacities the item's id.
            /// </summary>
            public int GetId()
            {
                return id;
            }
        }
    }

    public partial class FormMaxAppliances
    {
        private sealed partial class ApplianceOption
        {
            /// <summary>
            /// Give FormMaxAppliances read-only access to the option's id and text.
            /// </summary>
            public int GetId()
            {
                return id;
            }

            public string GetText()
            {
                return text;
            }
        }
    }
}
