/*
 * Names a cover page by string and writes that name into a native FaxCoverPageInfo structure. The
 * constructor and the Name setter both reject null and empty names, so SetCoverPageName always has
 * a non-empty string to copy.
 */
using System;
using System.Runtime.InteropServices;


namespace ceTe.BelleTor.Printing
{
    public class ServerCoverPage : FaxCoverPage
    {
        public ServerCoverPage(String name)
        {
            if (name == null || name.Length < 1)
            {
                throw new PrintingException("The name parameter of ServerCoverPage cannot " +
                    "be null or an empty string.");
            }

            this.name = name;
            
            
        }

        private String name;
        public String Name
        {
            get { return name; }
            set 
            {
                if (value == null || value.Length < 1)
                {
                    throw new PrintingException("The Name property of ServerCoverPage cannot be set to null " +
                        "or an empty string.");
                }
                else
                {

                    this.name = value; 
                }
            }
        }

        #region Unmanaged Code
        unsafe internal override void SetCoverPageName(FaxCoverPageInfo* faxCoverPageInfo)
        {
            // The name is copied to unmanaged memory as UTF-16. Its address is stored at byte
            // offset 4 and the value 1 at byte offset 8. The allocation is not released in this
            // method, so the structure's pointer stays valid after it returns.
            IntPtr unmanagedName = Marshal.StringToHGlobalUni(this.name);

            *(Int32*)((Byte*)faxCoverPageInfo + 4) = (Int32)unmanagedName.ToPointer();
            
            *(Int32*)((Byte*)faxCoverPageInfo + 8) = 1;

        }
        #endregion
    }
}
