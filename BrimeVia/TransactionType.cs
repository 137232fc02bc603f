namespace BrimeVia
{
    /// <summary>
    /// A request's transaction type; the same value plus 10 asks for the screen.
    /// </summary>
    public enum TransactionType
    {
        Sale = 1,
        Auth = 2,
        CaptureByRef = 3,
        Void = 4,
        Force = 5,
        CreditByRef = 6,
        Credit = 7
    }
}
