/// <summary>
/// Pairs a Symbol with an int priority; the symbol is fixed at construction and the priority starts
/// at zero.
/// </summary>
internal class SymbolDelInterest
{
    private Symbol moSymbol;
    private int mnPriority;

    public SymbolDelInterest(Symbol oSymbol)
    {
        this.moSymbol = oSymbol;
    }

    public Symbol Symbol
    {
        get { return moSymbol; }
    }

    public int Priority
    {
        get { return mnPriority; }
        set { mnPriority = value; }
    }
}
