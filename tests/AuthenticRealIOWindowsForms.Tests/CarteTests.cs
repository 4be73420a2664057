/*
 * Drives the same card reader through Lecteur in two ways, once with ServiceReal2009 and once with
 * ServiceRealOTManager. Each test checks the default notary card (DN, CRPCEN, profile and a 180×60
 * signature image), then switches to the clerk's card, then removes the card and checks that the
 * readers return null. The using around Lecteur restores the reader files when the test ends.
 */
using System;
using System.Drawing;
using Authentic.Real.IO.Authentification.CarteAPuce;
using Authentic.Real.IO.Windows.Forms.Authentification.CarteAPuce.ServiceRealOT;
using Xunit;
using ServiceReal2009Service = Authentic.Real.IO.Authentification.CarteAPuce.ServiceReal2009.ServiceReal2009;

namespace AuthenticRealIOWindowsForms.Tests
{
    /// <summary>Jobs 1 and 2: detect the card and read its holder, through ServiceReal2009.exe (002) and in process (003).</summary>
    public class CarteTests
    {
        [Fact]
        public void ServiceReal2009_LitLeTitulaireParLeProgramme()
        {
            using (var lecteur = new Lecteur())
            {
                var service = new ServiceReal2009Service();
                Assert.True(service.CarteDetectee);
                ICarteAPuce carte = service.Current;
                Assert.Equal("3990012345", carte.Dn);
                Assert.True(carte.IsNotaire);
                Assert.Equal(new Size(180, 60), carte.Signature.Size);
                Assert.Equal("3990012345", service.CurrentInfos.Dn);
                InfosCarte infos = carte.GetInfos();
                Assert.Equal(InfosCarte.E_PROFILE.NOTAIRE, infos.Profile);
                Assert.Equal("3990012345", infos.Crpcen);

                // Read without its image, the card asks the service for it when its signature is read.
                byte[] image = Lecteur.Donnee("GRAPHSIG");
                lecteur.Effacer("GRAPHSIG");
                ICarteAPuce sansImage = service.Current;
                // Current was taken while the image file was absent, and the file is restored
                // before Signature is read. The size check therefore passes only if the image is
                // fetched at that moment rather than when Current was built.
                lecteur.Poser("GRAPHSIG", image);
                Assert.Equal(new Size(180, 60), sansImage.Signature.Size);

                // CarteDe only replaces the certificate and DN files, so Current is read again for
                // the new holder.
                lecteur.CarteDe("clerc");
                Assert.True(service.Current.IsClerc);

                // Removing the card deletes the card folder, and every accessor must then give
                // null instead of failing.
                lecteur.RetirerCarte();
                Assert.False(service.CarteDetectee);
                Assert.Null(service.Current);
                Assert.Null(service.CurrentInfos);
            }
        }

        [Fact]
        public void ServiceRealOTManager_LitLaCarteEnProcessus()
        {
            using (var lecteur = new Lecteur())
            {
                var manager = new ServiceRealOTManager();
                Assert.True(manager.CarteDetectee);
                ICarteAPuce carte = manager.Current;
                Assert.Equal("3990012345", carte.Dn);
                Assert.True(carte.IsNotaire);
                Assert.Equal(new Size(180, 60), carte.Signature.Size);
                Assert.Equal("3990012345", manager.CurrentInfos.Dn);
                InfosCarte infos = carte.GetInfos();
                Assert.Equal(new[] { "MARTIN", "Sophie", "3990012345" }, new[] { infos.Nom, infos.Prenom, infos.Crpcen });
                Assert.Equal(InfosCarte.E_PROFILE.NOTAIRE, infos.Profile);

                lecteur.CarteDe("clerc");
                Assert.False(manager.CurrentInfos.IsNotaire);
                // With the clerk's card, the profile comes back as COLLABORATEUR instead of
                // NOTAIRE.
                infos = manager.GetInfosCarteWsOid(3);
                Assert.Equal(new[] { "DURAND", "Paul" }, new[] { infos.Nom, infos.Prenom });
                Assert.Equal(InfosCarte.E_PROFILE.COLLABORATEUR, infos.Profile);

                lecteur.RetirerCarte();
                Assert.False(manager.CarteDetectee);
                Assert.Null(manager.Current);
                // With no card inserted, the lookup gives null rather than throwing.
                Assert.Null(manager.GetInfosCarteWsOid(3));
            }
        }
    }
}
