/*
 * Wraps one QR code content entry for binding in a settings list, passing type, selection and
 * order straight through to the wrapped item. A selection change first raises SelectedChange so a
 * list owner can react, then notifies the view. Tipus decides both the display key and the length:
 * fixed lengths for package id and customer data, a stored length for free text. The length label
 * is formatted from a localized template on first read and then cached.
 */
using Cimiratkitolto.Gui.ViewModel.Beallitasok;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Model;
using System;

namespace Cimiratkitolto.Gui.ViewModel.Beallitasok
{
    public class QrKodTartalomListaElemViewModel : ViewModelBase
    {
        #region Fields
        private readonly QrKodTartalomListaElem _item;
        private int _length;
        private QrKodBeallitasok _parent;
        #endregion

        /// <summary>
        /// Base constructor gets false; the parent settings object is only stored here.
        /// </summary>
        public QrKodTartalomListaElemViewModel(QrKodBeallitasok pParent, QrKodTartalomListaElem pItem) : base(false)
        {
            _parent = pParent;
            _item = pItem;
        }

        public QrKodTartalomTipus Tipus
        {
            get { return _item.Tipus; }
            set
            {
                _item.Tipus = value;
            }
        }

        /// <summary>
        /// Notifies only on an actual change, raising SelectedChange before the PropertyChanged
        /// notification, so handlers see the new value already on the item.
        /// </summary>
        public bool Kivalasztva
        {
            get { return _item.Kivalasztva; }
            set
            {
                if (_item.Kivalasztva != value)
                {
                    _item.Kivalasztva = value;
                    OnSelectedChange();
                    OnPropertyChanged("Kivalasztva");
                }
            }
        }

        public int Sorszam
        {
            get { return _item.Sorszam; }
            set
            {
                if (_item.Sorszam != value)
                {
                    _item.Sorszam = value;
                    OnPropertyChanged("Sorszam");
                }
            }
        }

        public QrKodTartalomListaElem Item { get { return _item; } }

        /// <summary>
        /// Returns key strings rather than localized text; any type not listed yields an empty
        /// string.
        /// </summary>
        public string DisplayText
        {
            get
            {
                switch (Tipus)
                {
                    case QrKodTartalomTipus.Csomagazonosito:
                        return "CSOMAGAZONOSITO";
                    case QrKodTartalomTipus.SzabadSzoveg:
                        return "SZABAD_SZOVEG";
                    case QrKodTartalomTipus.Ugyfeladat1:
                        return "Ugyfeladat1";
                    case QrKodTartalomTipus.Ugyfeladat2:
                        return "Ugyfeladat2";
                    default: return string.Empty;
                }
            }
        }

        #region Is Enabled változó
        private bool _isEnabled = true;

        public bool IsEnabled
        {
            get { return _isEnabled; }
            set
            {
                if (_isEnabled != value)
                {
                    _isEnabled = value;
                    OnPropertyChanged("IsEnabled");
                }
            }
        }
        #endregion

        /// <summary>
        /// The setter only fills the backing field, and only free text reads it back: setting 100
        /// on a package-id entry still reads 26, while a customer-data entry reads 40.
        /// </summary>
        public int Length
        {
            get
            {
                switch (Tipus)
                {
                    case QrKodTartalomTipus.Csomagazonosito: return 26;
                    case QrKodTartalomTipus.SzabadSzoveg: return _length;
                    case QrKodTartalomTipus.Ugyfeladat1: return 40;
                    case QrKodTartalomTipus.Ugyfeladat2: return 40;
                    default: return 0;
                }
            }
            set
            {
                _length = value;
            }
        }
        #region LengthText
        private string _lengthText = "";

        /// <summary>
        /// Formatted once from the QR_KOD_CONTENT_LENGTH template with the current Length, so an
        /// Ugyfeladat1 entry gets 40 in its label; later changes to Tipus or Length do not reformat
        /// it unless the text is first set to empty.
        /// </summary>
        public string LengthText
        {
            get
            {
                if (string.IsNullOrEmpty(_lengthText))
                    _lengthText = string.Format(Lokalizacio.Instance.GetUIString("QR_KOD_CONTENT_LENGTH"), Length);

                return _lengthText;
            }
            set
            {
                if (_lengthText != value)
                {
                    _lengthText = value;
                    OnPropertyChanged("LengthText");
                }
            }
        }

        #endregion

        #region SelectedChange event

        /// <summary>
        /// Raised by the Kivalasztva setter only when the value really changes, with empty event
        /// arguments.
        /// </summary>
        public event EventHandler SelectedChange;

        private void OnSelectedChange()
        {
            if (SelectedChange != null)
            {
                SelectedChange(this, EventArgs.Empty);
            }
        }
        #endregion
    }
}
