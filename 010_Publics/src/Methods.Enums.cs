/*
 * Declares two enums nested in the partial Methods class.
 */
using System;


namespace Publics
{
    public partial class Methods
    {
        public enum decresult
        {
            /// <summary>
            /// First member is zero, so default(decresult) is Failure.
            /// </summary>
            Failure,
            Success
        }
        public enum decreturn
        {
            Resule,
            String
        }        
    }
}
