/*
 * Exposes note retrieval, creation, update and deletion for one server by forwarding each call to
 * a new NotesDataAccess built from that server's VoicertDb connection string. CurrentServer must
 * be set before any call, and changing it points later calls at another database.
 */
#region

using System;
using LandaRen.Core.Notes.DataAccess;
using LandaRen.Core.Servers;
using LandaRen.Trace.Core.Notes.DataAccess;

#endregion

namespace LandaRen.Trace.Core.Notes
{
    public class Notes
    {
        //PROPERTIES==============================================================================

        public Server CurrentServer { get; set; }

        //CONSTRUCTORS============================================================================
        public Notes(Server currentServer)
        {
            CurrentServer = currentServer;
        }

        //METHODS=================================================================================

        #region METHODS: PUBLIC

        public NotesDataSet.NotesDataTable Retrieve(NoteTypeEnum noteType, string userID)
        {
            NotesDataAccess d = new NotesDataAccess(CurrentServer.VoicertDb);
            return d.Retrieve(noteType, userID);
        }

        public void Create(NoteTypeEnum noteType, string userID, string subject, string body)
        {
            NotesDataAccess d = new NotesDataAccess(CurrentServer.VoicertDb);
            d.Create(noteType, userID, subject, body);
        }

        public void Update(Guid noteID, NoteTypeEnum noteType, string userID, string subject, string body)
        {
            NotesDataAccess d = new NotesDataAccess(CurrentServer.VoicertDb);
            d.Update(noteID, noteType, userID, subject, body);
        }

        public void Delete(Guid noteID)
        {
            NotesDataAccess d = new NotesDataAccess(CurrentServer.VoicertDb);
            d.Delete(noteID);
        }

        /// <summary>
        /// Returns null when no note has this ID, passed through from the data layer.
        /// </summary>
        public NotesDataSet.NotesRow Retrieve(Guid noteID)
        {
            NotesDataAccess d = new NotesDataAccess(CurrentServer.VoicertDb);
            return d.Retrieve(noteID);
        }

        #endregion
    }
}
