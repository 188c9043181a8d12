/*
 * Entity classes for the LinkChat database: admin settings, user-to-user links, direct and group
 * messages, profile posts with their comments, and sign-in input. Rows refer to each other only by
 * plain integer ids, such as user ids, the post PID and the conversation ConvoID, with no
 * navigation properties between them. Keys not named Id, ID or type name plus ID, such as MID, PID
 * and CMID, are declared in LinkChatDbEntities.
 */
namespace FP.Models
{
    using System;

    public class AdminWeb
    {
        public int ID { get; set; }
        public string ABOUT { get; set; }
        public string EMAIL { get; set; }
        public string LOGO { get; set; }
        public string PASSWORD { get; set; }
        public string THEME { get; set; }
    }

    // LinkOf has linked LinkWith.
    public class Link
    {
        public int ID { get; set; }
        public int LinkOf { get; set; }
        public int LinkWith { get; set; }
    }

    public class RandChatLink
    {
        public int ID { get; set; }
        public int LinkOf { get; set; }
        public int LinkWith { get; set; }
        public DateTime DateTime { get; set; }
    }

    public class Message
    {
        public int MID { get; set; }
        public int SenderID { get; set; }
        public int ReceiverID { get; set; }
        public DateTime MessageTime { get; set; }
        public string Statement { get; set; }
        public string MsgImage { get; set; }
        public string Seen { get; set; }
    }

    // A post on a profile.
    public class ProfileData
    {
        public int PID { get; set; }
        public int UserID { get; set; }
        public DateTime PostTime { get; set; }
        public string Image { get; set; }
        public string Subject { get; set; }
        public string Status { get; set; }
        public string Privacy { get; set; }
    }

    // A comment on the post PID.
    public class Commenta
    {
        public int ID { get; set; }
        public int PID { get; set; }
        public string Statement { get; set; }
        public int UserID { get; set; }
        /// <summary>
        /// The commenter's name is stored in the row beside UserID rather than read from Users.
        /// </summary>
        public string UserName { get; set; }
        public DateTime CTime { get; set; }
    }

    public class Conversation
    {
        public int ConversationID { get; set; }
        public int OwnerID { get; set; }
        public string ConvoName { get; set; }
        public string ConvoImage { get; set; }
    }

    // UserID is a member of the conversation ConvoID.
    public class ConvoLink
    {
        public int ID { get; set; }
        public int ConvoID { get; set; }
        public int UserID { get; set; }
    }

    public class CMessage
    {
        public int CMID { get; set; }
        public int ConvoID { get; set; }
        public int SenderID { get; set; }
        /// <summary>
        /// As in Commenta, the sender's name is stored beside SenderID.
        /// </summary>
        public string SenderName { get; set; }
        public DateTime MessageTime { get; set; }
        public string Statement { get; set; }
        public string MsgImage { get; set; }
    }

    /// <summary>
    /// Not in any DbSet of LinkChatDbEntities, so EF maps it to no table; it only holds an email
    /// and a password.
    /// </summary>
    public class LoginUser
    {
        public string Email { get; set; }
        public string Password { get; set; }
    }
}
