namespace BrimeVia.BaseForms
{
    /// <summary>
    /// The outcome of a request, mapped to the client's result code by Main.GetResultCode.
    /// </summary>
    public enum XMLResponseResult
    {
        Unknown,
        Approved,
        Declined,
        XMLRequestAborted,
        MalformedXMLRequest,
        XMLRequestNotPerformed,
        XMLRequestVoided,
        XMLRequestNonResponsive,
        BatchNotFound,
        UpdateInProgress,
        TimeoutExpired,
        TransactionCanceled,
        NoXMLResponse,
        ParsingError,
        Cancelled,
        timeOut,
        userAbortedRequest
    }

    public delegate void d_XMLResponseEventHandler(XMLResponseResult result, string response);

    public delegate void d_DeviceCaptureEventHandler(string data);
}
