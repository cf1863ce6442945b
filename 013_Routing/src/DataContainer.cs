/// <summary>
/// Wraps one ExpressionData so Save and Add3rdPartyFileName can serialize it to JSON under a
/// DataObject key.
/// </summary>
internal sealed class DataContainer {
    private ExpressionData dataObject;

    public DataContainer() {
    }

    public ExpressionData DataObject {
        get {
            return this.dataObject;
        }

        set {
            this.dataObject = value;
        }
    }
}
