/// <summary>
/// Holds one routing expression's title, description and value; Save fills it through the
/// four-argument constructor, while Add3rdPartyFileName uses the empty one and sets only
/// Description and Value, so Title stays null.
/// </summary>
internal sealed class ExpressionData {
    private string description;
    private string title;
    private ExpressionValue value;

    public ExpressionData() {
    }

    /// <summary>
    /// Builds a new ExpressionValue from expression and units; Save passes a title of NodeName plus
    /// backslash, ExpressionName, backslash, so a null NodeName yields a title starting with the
    /// backslash.
    /// </summary>
    public ExpressionData(string title, string description, string expression, string units) {
        this.Title = title;
        this.Description = description;
        this.Value = new ExpressionValue(expression, units);
    }

    public string Description {
        get {
            return this.description;
        }

        set {
            this.description = value;
        }
    }

    public string Title {
        get {
            return this.title;
        }

        set {
            this.title = value;
        }
    }

    public ExpressionValue Value {
        get {
            return this.value;
        }

        set {
            this.value = value;
        }
    }
}
