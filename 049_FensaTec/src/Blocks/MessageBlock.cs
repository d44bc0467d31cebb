using FensaTec.Wrapper;
using Sage;

namespace FensaTec.Blocks
{
    /// <summary>
    /// Wraps the message block created by the base class; every property and method forwards to
    /// that COM block and keeps no state of its own.
    /// </summary>
    public class MessageBlock : FensaTecBlock
    {
        protected IeWareMessageBlock _messageBlock;
        /// <summary>
        /// Message Block constructor - use this constructor only if you must instantiate the message block class directly
        /// e.g. to integrate with a Web Protocol - standard/default messageblock instances are already created.
        /// </summary>
        public MessageBlock() : base("messageblock")
        {
            // The cast yields null if the base block is not an IeWareMessageBlock, and then every
            // member below throws on first use.
            _messageBlock = baseCrmBlock as IeWareMessageBlock;
        }

        /// <summary>
        /// Message Block constructor - use this constructor only if you must use a name for the message block that is different from the standard/default name ("messageblock")
        /// </summary>
        public MessageBlock(string blockName) : base(blockName)
        {
            _messageBlock = baseCrmBlock as IeWareMessageBlock;
        }


        ~MessageBlock()
        {
        }
        public string AddressFrom
        {
            get { return _messageBlock.mAddressFrom; }
            set { _messageBlock.mAddressFrom = value; }

        }
        public string Body
        {
            get { return _messageBlock.mBody; }
            set { _messageBlock.mBody = value; }

        }
        public string ErrorMessage
        {
            // Read-only here; the value is set by the block itself after it tries to send.
            get { return _messageBlock.mErrorMessage; }
        }
        public string NameFrom
        {
            get { return _messageBlock.mNameFrom; }
            set { _messageBlock.mNameFrom = value; }

        }
        public bool SentOk
        {
            // Read-only; reports the outcome of the block's last send attempt.
            get { return _messageBlock.mSentOK; }
        }
        public bool ShowBCC
        {
            get { return _messageBlock.mShowBCC; }
            set { _messageBlock.mShowBCC = value; }
        }
        public bool ShowCC
        {
            get { return _messageBlock.mShowCC; }
            set { _messageBlock.mShowCC = value; }
        }
        public string Subject
        {
            get { return _messageBlock.mSubject; }
            set { _messageBlock.mSubject = value; }

        }
        public void AddRecipient(string address, string name, AddressTypes addressType)
        {
            // Converts the enum to the constant string the block expects, then uses the string
            // overload so both paths share one call.
            AddRecipient(address, name, CRMWrapper.EnumToConst(addressType));
        }

        public void AddRecipient(string address, string name, string addressType)
        {
            _messageBlock.AddRecipient(address, name, addressType);
        }
        public void RemoveRecipient(string address)
        {
            _messageBlock.RemoveRecipient(address);
        }

    }
}
