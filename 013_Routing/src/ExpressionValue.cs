/// <summary>
/// Pairs an expression string with its units; ExpressionData holds one as Value, and
/// Add3rdPartyFileName fills Expression with a FileExists or PathExists call whose colons are
/// doubled.
/// </summary>
internal sealed class ExpressionValue {
    private string expression;
    private string units;

    public ExpressionValue() {
    }

    public ExpressionValue(string expression, string units) {
        this.Expression = expression;
        this.Units = units;
    }

    public string Expression {
        get {
            return this.expression;
        }

        set {
            this.expression = value;
        }
    }

    public string Units {
        get {
            return this.units;
        }

        set {
            this.units = value;
        }
    }
}
