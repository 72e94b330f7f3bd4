/*
 * A mutable status flag that is read through OK and changed only through the write-only setOK.
 */
using SOLRITO.Contracts;
using System;

namespace HdbZ.Calculation.Contracts
{
    [Serializable]
    public class Status : IStatus
    {
        private bool _OK;

        public bool OK => _OK;

        public bool setOK
        {
            set => _OK = value;
        }
    }
}
