/*
 * Finds the first PKCS#11 slot whose token accepts the given PIN and wraps that slot in a
 * JsonSigner. The library is loaded for multi-threaded use, and slots without a token are skipped.
 * For each other slot, a read-only session is opened and a user login is tried. The first
 * successful login returns a signer that owns the slot and the session. Failures are printed, the
 * session is closed, and the next slot is tried. If none succeeds, the library is unloaded and
 * null is returned.
 */
using Net.Pkcs11Interop.Common;
using Net.Pkcs11Interop.HighLevelAPI;
using System;
using CAdESSigner;
using System.Collections.Generic;

namespace WebApplication1.Cms
{
    public class TokenHandle
    {

        /// <summary>
        /// Connect token to sign
        /// </summary>
        /// <param name="libraryPath"></param>
        /// <param name="pin"></param>
        /// <returns></returns>
        public static JsonSigner LoadToken(string libraryPath, string pin)
        {
            if (String.IsNullOrEmpty(libraryPath)) throw new ArgumentNullException("libraryPath");
            // A null PIN throws, but an empty one passes this check and is handled per slot below.
            if (pin == null) throw new ArgumentNullException("pin");
            IPkcs11Library pkcs11 = null;
            try
            {
                Pkcs11InteropFactories factories = new Pkcs11InteropFactories();
                pkcs11 = factories.Pkcs11LibraryFactory.LoadPkcs11Library(factories, libraryPath, AppType.MultiThreaded);
                // Every slot is listed, including empty readers, so the TokenPresent check below
                // filters them out.
                List<ISlot> slots = pkcs11.GetSlotList(SlotsType.WithOrWithoutTokenPresent);
                foreach (ISlot slot in slots)
                {
                    ISlotInfo slotInfo = slot.GetSlotInfo();
                    if (slotInfo.SlotFlags.TokenPresent)
                    {

                        ISession session = null;
                        try
                        {
                            session = slot.OpenSession(SessionType.ReadOnly);
                            // try to login to check valid pin

                            if (String.IsNullOrEmpty(pin))
                            {
                                if (session != null)
                                {
                                    session.Dispose();
                                    session = null;
                                }

                                // An empty PIN skips every slot, so LoadToken ends with null
                                // without trying any login.
                                continue;
                            }
                            // A wrong PIN makes Login throw, which lands in the catch below; that
                            // slot is then abandoned and the loop moves on.
                            session.Login(CKU.CKU_USER, pin);
                            // Returning here skips the pkcs11.Dispose at the end, so the library
                            // stays loaded while the signer uses its slot and session.
                            return new JsonSigner(slot, session);

                        }
                        catch (Exception e)
                        {
                            Console.WriteLine(e);
                            if (session != null)
                            {
                                session.Dispose();
                                session = null;
                            }
                        }
                    }
                }
            }
            catch (Exception e)
            {
                Console.WriteLine(e);
                if (pkcs11 != null)
                {
                    pkcs11.Dispose();
                    pkcs11 = null;
                }
            }
            // Reached only when no slot produced a signer, so unloading the library here cannot
            // invalidate a returned session.
            if (pkcs11 != null)
            {
                pkcs11.Dispose();
            }
            return null;
        }
    }
}
