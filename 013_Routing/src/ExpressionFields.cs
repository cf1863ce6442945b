/// <summary>
/// Stores five strings (name, label, source, target and remark), each read by a parameterless
/// method and written by a same-named one-argument overload rather than through properties.
/// </summary>
internal sealed class ExpressionFields {
    private string name;
    private string label;

    private string source;

    private string target;

    private string remark;

    /// <summary>
    /// Nothing is assigned here, so every getter returns null until its matching setter overload
    /// has run.
    /// </summary>
    public ExpressionFields() {
    }

    public string Name() {
        return this.name;
    }

    public void Name(string value) {
        this.name = value;
    }

    public string Label() {
        return this.label;
    }

    public void Label(string value) {
        this.label = value;
    }

    public string Source() {
        return this.source;
    }

    public void Source(string value) {
        this.source = value;
    }

    public string Target() {
        return this.target;
    }

    public void Target(string value) {
        this.target = value;
    }

    public string Remark() {
        return this.remark;
    }

    public void Remark(string value) {
        this.remark = value;
    }
}
