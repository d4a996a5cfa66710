namespace Cimiratkitolto.Logic
{
    /// <summary>
    /// Azon entitások számára, melyek szerkeszthetőek.
    /// </summary>
    public interface IEditableEntity
    {
        /// <summary>
        /// Igaz ha az entitás új.
        /// </summary>
        bool IsNew { get; set; }

        /// <summary>
        /// Igaz, ha az entitás szerkesztési módban van.
        /// </summary>
        bool IsInEditMode { get; }

        /// <summary>
        /// True if the entity holds invalid data. It is read-only, so implementations work it out
        /// themselves.
        /// </summary>
        bool IsInvalid { get; }

        /// <summary>
        /// Az entitást szerkesztési módba teszi.
        /// </summary>
        void Edit();

        /// <summary>
        /// Az entitáson végrehajtott módosításokat jóváhagyja.
        /// </summary>
        void AcceptChanges();

        /// <summary>
        /// Az entitáson végrehajtott módosításokat eldobja.
        /// </summary>
        void RejectChanges();

    }
}
