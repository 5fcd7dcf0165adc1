/*
 * Unit tests for the in-memory checks a request passes through: picking the first usable install
 * code, comparing a request's install codes with stored ones, counting key tries, and validating
 * tickets. Helpers build `WASRequest`, `Instcodes` and `WASActivation` objects without a database.
 * Each object gets `initObject` with a fresh collection before its fields are set by name.
 */
using System.Collections;
using System.Threading;
using de.renvonex.common.swbase;
using DraleLia;
using Xunit;

namespace DraleLia.Tests
{
    /// <summary>The rules a request is checked by: install codes, tries, tickets.</summary>
    public class RuleTests
    {
        [Fact]
        public void ValidInstcodeIsTheFirstListedTypeWithAValue()
        {
            LPRequest req = new LPRequest();
            // Fields are numbered from 1 by position: 1 = "a", 2 = " ", 3 = "c", 4 = "d".
            req.InstCodes = "a; ;c;d";
            int used = 0;
            // Type 2 is blank and 9 has no field, so both are skipped. Type 3 gives "c", and
            // `used` is set to 3.
            Assert.Equal("c", req.getValidInstcode(new ArrayList { 2, 9, 3, 4 }, ref used));
            Assert.Equal(3, used);
            // Type 2 is blank and 7 does not exist, so the result is an empty string and `used` is
            // -1.
            Assert.Equal("", req.getValidInstcode(new ArrayList { 2, 7 }, ref used));
            Assert.Equal(-1, used);
        }

        private static WASRequest request(string codes)
        {
            WASRequest r = new WASRequest();
            // The request is attached to a new collection before `insertInstcodes` is called on
            // it.
            r.initObject(new WASRequests());
            r.insertInstcodes(codes);
            return r;
        }

        private static Instcodes stored(string codes)
        {
            Instcodes ics = new Instcodes();
            string[] c = codes.Split(';');
            for (int i = 0; i < c.Length; i++)
            {
                Instcode ic = new Instcode();
                ic.initObject(ics);
                ics.Add(ic);
                // `Code` is the 1-based position, the same numbering the type lists use: "LB" = 1,
                // "MAC" = 2, "DISK" = 3, "HOST" = 4.
                ic.getFieldByName("Code").AsInteger = i + 1;
                ic.getFieldByName("Instcode").AsString = c[i];
            }
            return ics;
        }

        [Fact]
        public void SameInstcodes()
        {
            Instcodes ics = stored("LB;MAC;DISK;HOST");
            // listed types must all match, ignoring case
            Assert.True(ics.checkSameInstcodes(request("x;mac;disk;other"), new ArrayList { 2, 3 }, 0, true));
            // "DISK2" against "DISK" fails type 3, even though the other listed type matches.
            Assert.False(ics.checkSameInstcodes(request("x;mac;DISK2;HOST"), new ArrayList { 2, 3 }, 0, true));
            // the computer name (4) is local: ignored when asked to
            Assert.True(ics.checkSameInstcodes(request("LB;MAC;DISK;other"), new ArrayList { 4 }, 0, true));
            // With `false`, the computer name is compared, and "other" against "HOST" fails.
            Assert.False(ics.checkSameInstcodes(request("LB;MAC;DISK;other"), new ArrayList { 4 }, 0, false));
            // without a list: a minimum of matches, or all used codes
            Assert.True(ics.checkSameInstcodes(request("LB;MAC;x;y"), new ArrayList(), 2, false));
            // Only "LB" matches, which is 1 and below 2.
            Assert.False(ics.checkSameInstcodes(request("LB;x;y;z"), new ArrayList(), 2, false));
            // Three codes match and the changed computer name is ignored.
            Assert.True(ics.checkSameInstcodes(request("LB;MAC;DISK;changed"), new ArrayList(), 1, true));
            // The same three matches reach the minimum of 1, yet the changed computer name still
            // refuses when it is not ignored.
            Assert.False(ics.checkSameInstcodes(request("LB;MAC;DISK;changed"), new ArrayList(), 1, false));
        }

        private static WASActivation activation(int tries, int maxTries, bool locked)
        {
            WASActivation a = new WASActivation();
            a.initObject(new WASActivations());
            a.getFieldByName("Tries").AsInteger = tries;
            a.getFieldByName("MaxTries").AsInteger = maxTries;
            a.getFieldByName("IsLocked").AsBoolean = locked;
            return a;
        }

        [Fact]
        public void KeyTries()
        {
            // `MaxTries` 0 falls back to the limit argument of 2. Tries 1 is below it, so the
            // result is 0; at 2 tries the result is -1.
            Assert.Equal(0, activation(1, 0, false).checkKeyOk(2));
            Assert.Equal(-1, activation(2, 0, false).checkKeyOk(2));
            // `MaxTries` 3 replaces the argument, so 2 tries are still below the limit.
            Assert.Equal(0, activation(2, 3, false).checkKeyOk(2));    // the row's own maximum
            // `MaxTries` -1 gives 1 however many tries were used.
            Assert.Equal(1, activation(5, -1, false).checkKeyOk(2));   // unlimited
            // A locked row gives -2 even with no tries used.
            Assert.Equal(-2, activation(0, 0, true).checkKeyOk(2));

            History hist = new History();
            hist.initObject(new Histories());
            WASActivation a = activation(1, 0, false);
            // Accepting the key raises `Tries` from 1 to 2 and writes that count into the history
            // row's `Try` field.
            Assert.True(a.isKeyOk(2, 1, hist));
            Assert.Equal(2, a.getFieldByName("Tries").AsInteger);
            Assert.Equal(2, hist.getFieldByName("Try").AsInteger);
            // `Tries` is now 2 and equals the limit of 2, so a second call is refused.
            Assert.False(a.isKeyOk(2, 1, hist));
        }

        [Fact]
        public void Tickets()
        {
            string ticket = SWUtil.getTicket("key-one");
            // A ticket is only valid for the key it was made with, and an empty string never is.
            Assert.True(SWUtil.isTicketValid(ticket, "key-one", 5));
            Assert.False(SWUtil.isTicketValid(ticket, "key-two", 5));
            Assert.False(SWUtil.isTicketValid("", "key-one", 5));
            // The sleep lets more than a second pass, so the ticket falls outside a zero-minute
            // window.
            Thread.Sleep(1100);
            Assert.False(SWUtil.isTicketValid(ticket, "key-one", 0));  // older than its minutes
        }
    }
}
