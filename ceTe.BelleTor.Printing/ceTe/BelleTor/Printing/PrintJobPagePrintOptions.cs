/*
 * Holds page-level print settings that either follow the owning job's PrintOptions or keep values
 * of their own, depending on Inherit. While Inherit is true, which it is from construction, every
 * getter reads the job's current option and every setter throws. Turning Inherit off copies the
 * job's current options into local fields once. After that, getters return the local values and
 * setters validate and replace them. The name-based setters look values up in the job printer's
 * collections and report a miss with false rather than an exception.
 */
using System;
using System.Runtime.InteropServices;

namespace ceTe.BelleTor.Printing
{
    public class PrintJobPagePrintOptions
    {
        /// <summary>
        /// These initial values are never returned. Getters read the fields only after Inherit has
        /// turned false, and that change overwrites every field with the job's values.
        /// </summary>
        private HorizontalAlign horizontalAlign = HorizontalAlign.Center;
        private Boolean inherit = true;
        private PageOrientation orientation = null;
        private PaperSize paperSize = null;
        private PaperSource paperSource = null;
        private MediaType mediaType = null;
        private Boolean printAnnotations = false;
        private PageScaling scaling = null;
        private VerticalAlign verticalAlign = VerticalAlign.Middle;
        /// <summary>
        /// The owning job. Its PrintOptions supply values while inheriting, and its Printer is the
        /// reference for the printer-match checks and the by-name lookups.
        /// </summary>
        private PrintJob printJob;
        
        public HorizontalAlign HorizontalAlign
        {
            get
            {
                // The job's value is read live, so changes to the job's options show through until
                // Inherit is turned off.
                if(inherit)
                {
                    return printJob.PrintOptions.HorizontalAlign;
                }
                else
                {
                    return horizontalAlign;
                }

            }
            set
            {
                if(inherit)
                {
                    throw new PrintingException("The HorizontalAlign property cannot be set when " +
                        "Inherit is set to True.");
                }
                else
                {

                    this.horizontalAlign = value;
                    
                }
                
            }
        }

        public Boolean Inherit
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return inherit;
            }
            [param: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
            set
            {
                // The snapshot is taken only on a change from true to false. Setting false again
                // keeps the local values. Setting true keeps them stored but unread, and a later
                // change back to false overwrites them with a fresh snapshot.
                if(inherit && value == false)
                {
                    // Orientation is passed through the PageOrientation constructor, while the
                    // other options are assigned as the same references the job options return.
                    this.orientation = new PageOrientation(
                        printJob.PrintOptions.Orientation);

                    this.scaling = printJob.PrintOptions.Scaling;

                    this.paperSize = printJob.PrintOptions.PaperSize;

                    this.paperSource = printJob.PrintOptions.PaperSource;

                    this.mediaType = printJob.PrintOptions.MediaType;

                    this.horizontalAlign =printJob.PrintOptions.HorizontalAlign;

                    this.verticalAlign =
                        printJob.PrintOptions.VerticalAlign;
                        

                    this.printAnnotations = printJob.PrintOptions.PrintAnnotations;
                }
                this.inherit = value;
            }
        }

        
        public PageOrientation Orientation
        {
            get
            {
                if(inherit)
                {
                    return printJob.PrintOptions.Orientation;
                }
                else
                {
                    return orientation;
                    
                }

            }
            set
            {
                // Setting fails while inheriting even though the value would never be read, so
                // callers must set Inherit to false first.
                if(inherit)
                {
                    throw new PrintingException("The Orientation property cannot be set or read when " +
                        "Inherit is set to True.");
                }
                else
                {
                    // Null is rejected because the getter hands this field out as the page's
                    // effective orientation once Inherit is false.
                    if(value == null)
                    {
                        throw new PrintingException("The Orientation property cannot be set to null.");
                    }

                    this.orientation = value;
                }

            }
        }

        public PaperSize PaperSize
        {
            get
            {
                if(inherit)
                {
                    return printJob.PrintOptions.PaperSize;
                }
                else
                {
                    return paperSize;
                }
            }
            set
            {
                if(inherit)
                {
                    throw new PrintingException("The PaperSize property cannot be set when " +
                        "Inherit is set to True.");
                }
                else
                {
                    if(value == null)
                    {
                        throw new PrintingException("The PaperSize property cannot be set to null.");
                    }
                    // A PaperSize is accepted only if its Printer matches the job printer's
                    // SharedPrinter. For example, a size taken from another printer's list throws
                    // here.
                    if(value.Printer != printJob.Printer.SharedPrinter)
                    {
                        throw new PrintingException("This paper size cannot be used by this printer. " +
                            "It is from a different printer.");
                    }

                   
                    this.paperSize = value;

                }
            

            }
        }

        

        public PaperSource PaperSource
        {
            get
            {
                if(inherit)
                {
                    return printJob.PrintOptions.PaperSource;
                }
                else
                {
                    return paperSource;
                   
                }
            }
            set
            {
                if(inherit)
                {
                    throw new PrintingException("The PaperSource property cannot be set when " +
                        "Inherit is set to True.");
                }
                else
                {
                    if(value == null)
                    {
                        throw new PrintingException("The PaperSource property cannot be set to null.");
                    }
                    // The same printer-match rule as PaperSize applies to paper sources.
                    if(value.Printer != printJob.Printer.SharedPrinter)
                    {
                        throw new PrintingException("This paper source cannot be used by this printer. " +
                            "It is from a different printer.");
                    }

                    
                    this.paperSource = value;
                }
                
 
            }
        }

        
        public MediaType MediaType
        {
            get
            {
                if(inherit)
                {
                    return printJob.PrintOptions.MediaType;

                }
                else
                {
                    return mediaType;
                   
                }
            }
            set
            {
                if(inherit)
                {
                    throw new PrintingException("The MediaType property cannot be set when Inherit is set to True.");
                }
                else
                {
                    if(value == null)
                    {
                        throw new PrintingException("The MediaType property cannot be set to null.");
                    }
                    // The same printer-match rule applies to media types.
                    if(value.Printer != printJob.Printer.SharedPrinter)
                    {
                        throw new PrintingException("This media type cannot be used by this printer. " +
                            "It is from a different printer.");
                    }
                    
                    this.mediaType = value;

                }
            }
        }
 
        
        public Boolean PrintAnnotations
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                if(inherit)
                {
                    return printJob.PrintOptions.PrintAnnotations;
                }
                else
                {
                    return printAnnotations;
                }
            }
            [param: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] set
            {
                // Unlike the other setters this one has no else branch, but the throw ends the
                // call, so the assignment runs only when not inheriting.
                if(inherit)
                {
                    throw new PrintingException("The PrintAnnotation property cannot be set when " +
                        "Inherit is set to True.");

                }
                this.printAnnotations = value;
            }
        }
 
      
        public PageScaling Scaling
        {
            get
            {
                if(inherit)
                {
                    return printJob.PrintOptions.Scaling;

                }
                else
                {
                    return scaling;
                }
            }
            set
            {
                if(inherit)
                {
                    throw new PrintingException("The Scaling property cannot be set when " +
                        "Inherit is set to True.");
                }
                else
                {
                    if(value == null)
                    {
                        throw new PrintingException("The Scaling property cannot be set to null.");
                    }

                    this.scaling = value;
                }
            }
        }

       
        public VerticalAlign VerticalAlign
        {
            get
            {
                if(inherit)
                {
                    return printJob.PrintOptions.VerticalAlign;
                }
                else
                {
                    return verticalAlign;
                }
            }
            set
            {
                if(inherit)
                {
                    throw new PrintingException("The VerticalAlign property cannot be set when " +
                        "Inherit is set to True.");

                }
                else
                {
                    this.verticalAlign = value;
                }

            }
        }

       
        [return: MarshalAs(UnmanagedType.U1)]
        public Boolean SetPaperSizeByName(String name)
        {
            if(inherit)
            {
                throw new PrintingException("The paper size cannot be set when Inherit is set to True.");
            }

            
            // The name is looked up in the job printer's PaperSizes, and the result is stored
            // without the printer-match check the PaperSize setter makes. A null result returns
            // false and leaves the current paper size unchanged.
            PaperSize papersize = printJob.Printer.PaperSizes[name];

            if(papersize == null)
            {
                return false;
            }

            this.paperSize = papersize;
            return true;
        }


        [return: MarshalAs(UnmanagedType.U1)]
        public Boolean SetPaperSourceByName(String name)
        {
            if (inherit)
            {
                throw new PrintingException("The paper source cannot be set when Inherit is set to True.");
            }


            // This follows the same pattern as SetPaperSizeByName, using the printer's
            // PaperSources.
            PaperSource papersource = printJob.Printer.PaperSources[name];

            if (papersource == null)
            {
                return false;
            }

            this.paperSource = papersource;
            return true;
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public Boolean SetMediaTypeByName(String name)
        {
            if (inherit)
            {
                throw new PrintingException("The media type cannot be set when Inherit is set to True.");
            }


            // This follows the same pattern, using MediaTypes. The local variable shadows the
            // mediaType field, so the field is written through this.
            MediaType mediaType = printJob.Printer.MediaTypes[name];

            if (mediaType == null)
            {
                return false;
            }

            this.mediaType = mediaType;
            return true;
        }



        
        /// <summary>
        /// Starts in inherit mode, so nothing is copied from the job until Inherit is set to false.
        /// </summary>
        internal PrintJobPagePrintOptions(PrintJob printJob)
        {
            this.printJob = printJob;    
        }
 
    }
}
