/*
 * Card read by ServiceReal2009, holding its DN and notary flag. When the signature image was not
 * read with the card, it is fetched lazily through that service.
 */
namespace Authentic.Real.IO.Authentification.CarteAPuce.ServiceReal2009
{
    public partial class CarteAPuce : ICarteAPuce
    {
        /// <summary>
        /// Null until an image is known. It is set by the first constructor or cached by the
        /// Signature getter, and TryGetSignature reads it directly.
        /// </summary>
        internal System.Drawing.Image _signature;

        internal CarteAPuce( ServiceReal2009 sr2009, string _dn, System.Drawing.Image sign, bool _isNotaire )
        {
            ServiceReal2009 = sr2009;
            Dn = _dn;
            _signature = sign;
            IsNotaire = _isNotaire;
        }

        /// <summary>
        /// Leaves the signature null and IsNotaire false, so a card built this way has IsClerc
        /// true.
        /// </summary>
        internal CarteAPuce( ServiceReal2009 sr2009, string _dn )
        {
            ServiceReal2009 = sr2009;
            Dn = _dn;
        }

        private ServiceReal2009 ServiceReal2009 { get; }

        public string Dn { get; }

        public System.Drawing.Image Signature
        {
            get
            {
                // A failed fetch leaves the field null, so each later access starts a new card
                // read until one succeeds.
                if ( _signature == null )
                {
                    System.Drawing.Image img;
                    if ( ServiceReal2009.TryGetSignature( this, out img ) )
                        _signature = img;
                }
                return _signature;
            }
        }

        public bool IsNotaire { get; }

        public bool IsClerc => !IsNotaire;

    }
}
