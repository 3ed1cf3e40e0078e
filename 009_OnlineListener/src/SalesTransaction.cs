/*
 * Models a sales transaction as nested objects: transaction, header, then header fields carrying
 * status, response message and external ID. Each constructor creates its child object, so the
 * whole chain is non-null right after construction.
 */
namespace OnlineListener
{
    /// <summary>
    /// The status values are plain strings, so they fit the string Status property in
    /// TransactionHeaderFields.
    /// </summary>
    public static class TransactionStatuses
    {
        public static readonly string Success = "OnlineResponse_Success";
        public static readonly string Failure = "OnlineResponse_Failure";
        public static readonly string Warning = "OnlineResponse_Warning";
    }

    public class SalesTransaction
    {
        public TransactionHeader TransactionHeader { get; set; }
        public SalesTransaction()
        {
            TransactionHeader = new TransactionHeader();
        }
        /// <summary>
        /// Creates the header first, so its fields object exists before the three values are
        /// written into it.
        /// </summary>
        public SalesTransaction(string Status, string OnlineResponseMessage, string ExternalID)
        {
            TransactionHeader = new TransactionHeader();
            TransactionHeader.TransactionHeaderFields.Status = Status;
            TransactionHeader.TransactionHeaderFields.OnlineResponseMessage = OnlineResponseMessage;
            TransactionHeader.TransactionHeaderFields.ExternalID = ExternalID;
        }
    }

    public class TransactionHeader
    {
        public TransactionHeaderFields TransactionHeaderFields { get; set; }
        public TransactionHeader()
        {
            TransactionHeaderFields = new TransactionHeaderFields();
        }
    }

    public class TransactionHeaderFields
    {
        public string ExternalID { get; set; }
        public string OnlineResponseMessage { get; set; }
        public string Status { get; set; }
    }
}
