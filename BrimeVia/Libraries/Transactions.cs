/*
 * Static helpers for a payment gateway client. They turn AVS, CVV and transaction-type codes into
 * readable text, build an error reply in the gateway's XML format when a request cannot be
 * processed, and make single calls to the reporting, vault and VAN web services. No state is
 * shared between calls: each lookup table and each service proxy is created inside the method that
 * uses it and discarded when that method returns.
 */
using System;
using System.Collections.Generic;
using System.Data;

using NorvaRen.Client;
using NorvaRen.VAN;

namespace BrimeVia.Libraries
{
    /// <summary>
    /// Declared abstract and holds only static members, so callers use it through the type name
    /// rather than creating an instance.
    /// </summary>
    public abstract class Transactions
    {
        /// <summary>
        /// Given the Address Verification Service code, return a text description of the result.
        /// </summary>
        /// <param name="code">The AVS code</param>
        /// <returns>Human readable text associated with the AVS code.</returns>
        public static string GetAVSCodeDescription(string code)
        {
            // Matching is exact and case-sensitive, so "a" does not match "A". A null code matches
            // no case and does not throw. Note that "C" and "N" return the same text.
            switch (code)
            {
                case "A":
                    return "Street address matches, but 5-digit and 9-digit postal code do not match.";
                case "B":
                    return "Street address matches, but postal code not verified.";
                case "C":
                    return "Street address and postal code do not match.";
                case "E":
                    return "AVS data is invalid or AVS is not allowed for this card type.";
                case "G":
                    return "Non-U.S. issuing bank does not support AVS.";
                case "I":
                    return "Address not verified.";
                case "K":
                    return "Card member's name matches but billing address and billing postal code do not match.";
                case "L":
                    return "Card member's name and billing postal code match, but billing address does not match.";
                case "N":
                    return "Street address and postal code do not match.";
                case "O":
                    return "Card member's name and billing address match, but billing postal code does not match.";
                case "P":
                    return "Postal code matches, but street address not verified.";
                case "W":
                    return "Street address does not match, but 9-digit postal code matches.";
                case "Z":
                    return "Street address does not match, but 5-digit postal code matches.";
            }

            // Any code not listed, including null, gives an empty string rather than null, so
            // callers can treat empty as "no description".
            return string.Empty;
        }

        /// <summary>
        /// Given the Card Code Verification (CVV) code, return a text description of the result.
        /// </summary>
        /// <param name="code">The CVV code</param>
        /// <returns>Human readable text associated with the CVV code.</returns>
        public static string GetCVVCodeDescription(string code)
        {
            // Only the no-match code "N" has a description. Every other CVV result, including a
            // successful match, yields an empty string.
            switch (code)
            {
                case "N":
                    return "CVV No Match";
            }
            
            return string.Empty;
        }

        /// <summary>
        /// Given the transaction ID number, return a text description of the transaction.
        /// </summary>
        /// <param name="transactionID">The transaction ID</param>
        /// <returns>Human readable text associated with the transaction code.</returns>
        public static string GetTransactionDescription(int transactionID)
        {
            // The table is rebuilt on every call. Each TransactionType value maps to its "NonUI"
            // label, and that value plus 10 maps to the plain label. For example, if Sale were 1,
            // key 1 gives "Sale - NonUI" and key 11 gives "Sale". Dictionary.Add throws if two
            // keys collide, so no enum value may equal another value or another value plus 10.
            Dictionary<int, string> dic = new Dictionary<int, string>();

            dic.Add((int)TransactionType.Sale, "Sale - NonUI");
            dic.Add((int)TransactionType.Auth, "Auth - NonUI");
            dic.Add((int)TransactionType.CaptureByRef, "Capture By Reference - NonUI");
            dic.Add((int)TransactionType.Void, "Void - NonUI");
            dic.Add((int)TransactionType.Force, "Force - NonUI");
            dic.Add((int)TransactionType.CreditByRef, "Credit By Reference - NonUI");
            dic.Add((int)TransactionType.Credit, "Credit - NonUI");
            dic.Add((int)TransactionType.Sale + 10, "Sale");
            dic.Add((int)TransactionType.Auth + 10, "Auth");
            dic.Add((int)TransactionType.CaptureByRef + 10, "Capture By Reference");
            dic.Add((int)TransactionType.Void + 10, "Void");
            dic.Add((int)TransactionType.Force + 10, "Force");
            dic.Add((int)TransactionType.CreditByRef + 10, "Credit By Reference");
            dic.Add((int)TransactionType.Credit + 10, "Credit");

            // An ID not in the table returns an empty string instead of throwing
            // KeyNotFoundException.
            return (dic.ContainsKey(transactionID)) ? dic[transactionID] : string.Empty;
        }

        /// <summary>
        /// This method gets called when there has been a critical error in calling the gateway
        /// such that we don't even have a request to work with.  We create an xml Request_v1 object
        /// so that we can create a proper Response_v1 object that we can serialize into the correct
        /// xml to send back to the caller.
        /// </summary>
        /// <param name="request">A request object so we know what type it is</param>
        public static string CreateErrorResponse(Request_v1 request, string code, string message)
        {
            // The request is read only to decide which kind of section to return. request itself
            // must not be null, because its properties are read without a check.
            Response_v1 response = new Response_v1();

            List<Response_v1.PaymentResponseType> lstPaymentResponse = new List<Response_v1.PaymentResponseType>();
            List<Response_v1.RecurringStatusQueryResponseType> lstRecurringStatusQueryResponses = new List<Response_v1.RecurringStatusQueryResponseType>();
            List<Response_v1.TransactionStatusQueryResponseType> lstTransactionStatusQueryResponses = new List<Response_v1.TransactionStatusQueryResponseType>();
            Response_v1.VaultResponseType oVaultResponse = new Response_v1.VaultResponseType();

            // One counter is reused by each loop below. Only one branch runs per call, so the
            // loops never share it.
            int x = 0;
            // The branches are tested in this order: payments, batch, recurring queries,
            // transaction queries, vault. Only the first non-null section gets error entries. If
            // none is set, the serialized response has no result sections.
            if (request.Payments != null)
            {
                // Each payment gets its own entry with the same code and message and indicator
                // "X". For example, three payments give three identical PaymentResponses. An empty
                // array gives an empty result array, and the later branches are not checked.
                for (x = 0; x < request.Payments.Length; x++)
                {
                    Response_v1.PaymentResponseType payment = new Response_v1.PaymentResponseType();
                    payment.Response = new Response_v1.ResponseType();
                    payment.Response.ResponseCode = code;
                    payment.Response.ResponseMessage = message;
                    payment.Response.ResponseIndicator = "X";
                    lstPaymentResponse.Add(payment);
                }

                response.PaymentResponses = lstPaymentResponse.ToArray();
            }
            else if (request.Batch != null)
            {
                // A batch gets a single response, not one per item.
                Response_v1.BatchResponseType batch = new Response_v1.BatchResponseType();
                batch.Response = new Response_v1.ResponseType();
                batch.Response.ResponseCode = code;
                batch.Response.ResponseMessage = message;
                batch.Response.ResponseIndicator = "X";

                response.BatchResponse = batch;
            }
            else if (request.RecurringStatusQueries != null)
            {
                // Each recurring status query gets a Responses array holding one ResponseType.
                // This differs from the other branches, which set a single Response property.
                for (x = 0; x < request.RecurringStatusQueries.Length; x++)
                {
                    Response_v1.RecurringStatusQueryResponseType oRecurringStatusQueryResponse = new Response_v1.RecurringStatusQueryResponseType();

                    List<Response_v1.ResponseType> lstResponses = new List<Response_v1.ResponseType>();

                    Response_v1.ResponseType oResponse = new Response_v1.ResponseType();
                    oResponse.ResponseCode = code;
                    oResponse.ResponseMessage = message;
                    oResponse.ResponseIndicator = "X";

                    lstResponses.Add(oResponse);

                    oRecurringStatusQueryResponse.Responses = lstResponses.ToArray();

                    lstRecurringStatusQueryResponses.Add(oRecurringStatusQueryResponse);
                }

                response.RecurringStatusQueryResponses = lstRecurringStatusQueryResponses.ToArray();
            }
            else if (request.TransactionStatusQueries != null)
            {
                // Builds one error entry per transaction status query, in the same order as the
                // request.
                for (x = 0; x < request.TransactionStatusQueries.Length; x++)
                {
                    Response_v1.TransactionStatusQueryResponseType oTransactionStatusQueryResponse = new Response_v1.TransactionStatusQueryResponseType();
                    oTransactionStatusQueryResponse.Response = new Response_v1.ResponseType();
                    oTransactionStatusQueryResponse.Response.ResponseCode = code;
                    oTransactionStatusQueryResponse.Response.ResponseMessage = message;
                    oTransactionStatusQueryResponse.Response.ResponseIndicator = "X";

                    lstTransactionStatusQueryResponses.Add(oTransactionStatusQueryResponse);
                }

                response.TransactionStatusQueryResponses = lstTransactionStatusQueryResponses.ToArray();
            }
            else if (request.VaultOperation != null)
            {
                // Set up Response Properties
                oVaultResponse.Response = new Response_v1.ResponseType();
                oVaultResponse.Response.ResponseCode = code;
                oVaultResponse.Response.ResponseMessage = message;
                oVaultResponse.Response.ResponseIndicator = "X";

                // The vault response object is created at the top of the method but attached to
                // the response only in this branch.
                response.VaultResponse = oVaultResponse;
            }

            // The response is wrapped in a VanResponse_v1 so that ToXml produces the full reply
            // envelope the caller expects.
            VanResponse_v1 vanResponse = new VanResponse_v1();
            vanResponse.Response = response;

            return vanResponse.ToXml();
        }

        /// <summary>
        /// Makes a single call to the reporting service and returns the DataSet it produces. The
        /// using block disposes the proxy once the call returns. Service and network exceptions are
        /// passed on to the caller.
        /// </summary>
        public static System.Data.DataSet GetTransactionDataByReference(string merchantId, string merchantKey, string vanReference)
        {
            using (BrimeVia.Libraries.wsVTermReporting.VTERM_REPORTING ws = new wsVTermReporting.VTERM_REPORTING())
            {
                return ws.VIEW_BANKCARD_TRANSACTION_DETAIL(merchantId, merchantKey, vanReference);
            }
        }

        /// <summary>
        /// Returns the raw string from the vault service's SELECT_DATA, without parsing it. The
        /// using block disposes the proxy after the call.
        /// </summary>
        public static string GetVaultData(string merchantId, string merchantKey, string vaultGuid)
        {
            using (BrimeVia.Libraries.wsVault.wsVault v = new wsVault.wsVault())
            {
                return v.SELECT_DATA(merchantId, merchantKey, vaultGuid);
            }
        }

        /// <summary>
        /// Serializes the whole request with ToXml and sends it to ProcessRequest. The reply string
        /// is returned as received, so the caller must parse any settings it contains.
        /// </summary>
        public static string GetDefaultSettingsStringFromWS(VanRequest_v1 r)
        {
            using (BrimeVia.Libraries.wsVan.wsVan ws = new wsVan.wsVan())
            {
                return ws.ProcessRequest(r.ToXml());
            }
        }
    }
}
