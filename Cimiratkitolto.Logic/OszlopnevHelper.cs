/*
 * Hands out spreadsheet-style column letters one call at a time, keeping its position in private
 * fields between calls. The first 26 calls return A to Z, then the counter switches to two
 * letters: AA, AB and so on. Each instance therefore serves a single sequence, read in order.
 */
using System;
using System.ComponentModel;
using System.Runtime.CompilerServices;

namespace Cimiratkitolto.Logic
{
    public class OszlopnevHelper : INotifyPropertyChanged
    {
        #region INotifyPropertyChanged

        public event PropertyChangedEventHandler PropertyChanged;

        protected void OnPropertyChanged(string name)
        {
            PropertyChangedEventHandler handler = PropertyChanged;
            if (handler != null)
            {
                handler(this, new PropertyChangedEventArgs(name));
            }
        }

        #endregion

        /// <summary>
        /// Set once the single-letter range is used up; from then on o1 holds the first letter and
        /// o2 the second.
        /// </summary>
        private bool bo1Over;
        private char o1;
        private char o2;

        public OszlopnevHelper()
        {
            bo1Over = false;
            // Character 64 comes just before 'A', so the first call's increment yields "A".
            o1 = Convert.ToChar(64);
        }


        public string KovetkezoOszlopNev()
        {
            string sC1 = "";

                if (bo1Over == true)
                {
                    // Steps the second letter; going past Z wraps it to A and carries into the
                    // first letter, so "AZ" is followed by "BA".
                    o2 = Convert.ToChar(o2 + 1);
                    if (o2 > 'Z')
                    {
                        o2 = 'A';
                        o1 = Convert.ToChar(o1 + 1);
                    }
                    sC1 = o1.ToString() + o2.ToString();
                }
                else
                {
                    o1 = Convert.ToChar(o1 + 1);

                    // 90 is 'Z'; passing it on the 27th call starts the two-letter form and
                    // returns "AA" instead of a single letter.
                    if (o1 > 90)
                    {
                        o1 = 'A';
                        o2 = 'A';
                        bo1Over = true;                       
                        sC1 = o1.ToString() + o2.ToString();
                    }
                    else
                    {

                        sC1 = o1.ToString();

                    }
                }
        
           return sC1;
        }

    }
}
