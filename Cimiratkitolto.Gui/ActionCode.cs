namespace Cimiratkitolto.Gui
{
    /// <summary>
    /// The mode numbers that App.StartHelper hands to SetupHelper as its first argument (its
    /// ApplicationMode: 1 backup, 2 restore, 4 database delete).
    /// </summary>
    public enum ActionCode
    {
        MentesiAkcio = 1,
        VisszaALlitasiAkcio = 2,
        AdabazisTorlesAkcio = 4
    }
}
