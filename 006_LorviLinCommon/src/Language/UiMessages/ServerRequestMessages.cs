/*
 * Holds the three labels for a request sent to the server: the send action, the confirmation, and
 * a dated confirmation. One value is a get-only property and two are read-only fields; all three
 * are set only by the constructor. A code other than "en" or "fr" throws ArgumentException.
 */
using System;

namespace LorviLin.Common.Language.UiMessages
{
    /// <summary>
    /// Class ServerRequestMessages.
    /// </summary>
    public class ServerRequestMessages
    {
        public string SendRequest { get; }

        public readonly string RequestSent;

        /// <summary>
        /// A format string whose {0} takes the date the request was sent.
        /// </summary>
        public readonly string RequestSentOn;

        /// <summary>
        /// Initializes a new instance of the <see cref="ServerRequestMessages"/> class.
        /// </summary>
        /// <param name="language">The language.</param>
        /// <exception cref="ArgumentException">value</exception>
        public ServerRequestMessages(string language)
        {
            switch (language)
            {
                case "en":
                    this.SendRequest = "Send request";
                    this.RequestSent = "Request sent";
                    this.RequestSentOn = "Request sent on {0}";
                    break;
                case "fr":
                    this.SendRequest = "Envoyer une demande";
                    this.RequestSent = "Demande envoyée";
                    this.RequestSentOn = "Demande envoyée le {0}";
                    break;
                default:
                    // For null the message reads "Unknown value: null".
                    throw new ArgumentException($"Unknown value: {language ?? "null"}", nameof(language));
            }
        }
    }
}
