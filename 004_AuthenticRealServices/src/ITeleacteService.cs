/*
 * Declares a messaging contract to open conversations, send messages built from SendPart lists,
 * fetch and commit messages by type, download attachments, and count or release messages. Every
 * call except GetNewConversationId names a manufacturer.
 */
using System.Collections.Generic;
using System.IO;
using Authentic.Real.Services.Datas;

namespace Authentic.Real.Services
{
    public interface ITeleacteService
    {
        string GetNewConversationId();

        /// <summary>
        /// Each part in pParts pairs a name with a file.
        /// </summary>
        string SendMessage(string pIdConversation, string pTypeMessage, string pIdMessage, string pBalDestinataire, string pManufacturer, List<SendPart> pParts);

        GetResponse Get(string pTypeMessage, string pManufacturer);

        /// <summary>
        /// List form of Get, covering several message types in one call.
        /// </summary>
        GetResponse Get(List<string> pTypesMessage, string pManufacturer);

        /// <summary>
        /// The three GetAttachment forms give one attachment as a file with a bool result, as
        /// bytes, or as a stream.
        /// </summary>
        bool GetAttachment(FileInfo fichierPieceJointe, string pIdMessage, string pIdPieceJointe, string pManufacturer);

        byte[] GetAttachment(string pIdMessage, string pIdPieceJointe, string pManufacturer);

        Stream GetAttachmentStream(string pIdMessage, string pIdPieceJointe, string pManufacturer);

        void Commit(string pIdMessage, string pManufacturer);

        void ChangeLra(string pProjet, string pAncienManufacturer, string pNouveauManufacturer);

        /// <summary>
        /// List form of ChangeLra, applying one manufacturer change to several projects.
        /// </summary>
        void ChangeLra(List<string> pProjets, string pAncienManufacturer, string pNouveauManufacturer);

        bool ReleaseRetours(string pProjet, string pConversationId, string pMessageId, string pManufacturer);

        int GetNombre(string pCrpcen, string pTypeMessage, string pManufacturer);

        /// <summary>
        /// Counts for one pCrpcen, across one message type or a list of them.
        /// </summary>
        int GetNombre(string pCrpcen, List<string> pTypesMessage, string pManufacturer);

    }
}
