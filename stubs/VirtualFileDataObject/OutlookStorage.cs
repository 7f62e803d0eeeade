// Stand-in for the third-party OutlookStorage.Message (a saved Outlook .msg file: sender, sent and
// received time, its properties as text), handed on to the MsgReader package.
using System;
using System.IO;
using System.Text;

namespace VirtualFileDataObject.OutlookStorage
{
    public class Message : IDisposable
    {
        private readonly MsgReader.Outlook.Storage.Message _msg;

        public Message(string msgFile) { _msg = new MsgReader.Outlook.Storage.Message(msgFile); }

        public Message(Stream msgStream)
        {
            if (msgStream.CanSeek) msgStream.Position = 0;
            _msg = new MsgReader.Outlook.Storage.Message(msgStream);
        }

        public string From
        {
            get
            {
                var s = _msg.Sender;
                if (s == null) return "";
                return string.IsNullOrEmpty(s.DisplayName) ? (s.Email ?? "") : s.DisplayName;
            }
        }

        public DateTime ReceivedOn { get { return _msg.ReceivedOn.HasValue ? _msg.ReceivedOn.Value.LocalDateTime : DateTime.MinValue; } }

        public DateTime SentOn { get { return _msg.SentOn.HasValue ? _msg.SentOn.Value.LocalDateTime : DateTime.MinValue; } }

        /// <summary>The message's main properties, one "Name: value" a line.</summary>
        public string GetMapiProperties()
        {
            var sb = new StringBuilder();
            sb.AppendLine("Subject: " + _msg.Subject);
            sb.AppendLine("From: " + From);
            sb.AppendLine("To: " + _msg.GetEmailRecipients(MsgReader.Outlook.RecipientType.To, false, false));
            sb.AppendLine("Cc: " + _msg.GetEmailRecipients(MsgReader.Outlook.RecipientType.Cc, false, false));
            sb.AppendLine("Attachments: " + _msg.Attachments.Count);
            return sb.ToString();
        }

        public void Dispose() { _msg.Dispose(); }
    }
}
