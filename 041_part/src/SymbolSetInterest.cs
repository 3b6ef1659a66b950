/// <summary>
/// Carries a Symbol together with a priority, a requested interest byte and the previous interest
/// byte, all settable after construction. The copy constructor copies these four values. The Symbol
/// is a reference, so both copies point to the same Symbol object, and a change made through either
/// one is seen by the other.
/// </summary>
internal class SymbolSetInterest
{
    private Symbol moSymbol;
    private int mnPriority;
    private byte mbyInterest;
    private byte mbyPrevInterest;

    public SymbolSetInterest(Symbol oSymbol)
    {
        this.moSymbol = oSymbol;
    }

    public SymbolSetInterest(SymbolSetInterest original)
    {
        this.moSymbol = original.Symbol;
        this.mnPriority = original.Priority;
        this.mbyInterest = original.mbyInterest;
        this.mbyPrevInterest = original.PrevInterest;
    }

    public Symbol Symbol
    {
        get { return moSymbol; }
        set { moSymbol = value; }
    }

    public int Priority
    {
        get { return mnPriority; }
        set { mnPriority = value; }
    }

    public byte Interest
    {
        get { return mbyInterest; }
        set { mbyInterest = value; }
    }

    public byte PrevInterest
    {
        get { return mbyPrevInterest; }
        set { mbyPrevInterest = value; }
    }
}
