/*
 * Gives raw-memory access to a family of value types laid out as 32-bit words: single-handle
 * holders, growable arrays of such holders, and two chained hash tables. A handle holder keeps its
 * pointer in its first four bytes; constructors store the pointer and make a follow-up call when
 * it is nonzero, while assignments first release the old handle and then store the new one. The
 * arrays keep a data pointer at offset 0 and an element count at offset 8, and their insert
 * routines open a gap with memmove. The hash tables hash a key taken from offset 12 of each node,
 * pick a bucket by modulo, and keep nodes with equal keys next to each other inside a bucket.
 */
namespace Biz
{
	unsafe internal partial class Module
	{
		public static uint* fln (ns* self)
		{
			// The field is read at byte offset 4, and its address is returned rather than its
			// value, so callers can write through it.
			uint* field = (uint*)((byte*)self + 4);
			return field;
		}

		public static void flo (nr* self)
		{
		}

		/// <summary>
		/// Copying an iterator copies only its first 32-bit word, which is the node address it
		/// points at.
		/// </summary>
		public static nt.ConstIterator* flp (nt.ConstIterator* self, nt.ConstIterator* rIter)
		{
			*(int*)self = *(int*)rIter;
			return self;
		}

		public static ns* flq (nt.ConstIterator* self)
		{
			ns* value = fqd(self);
			return value;
		}

		/// <summary>
		/// True when the two iterators hold different node addresses; this is the negation of the
		/// equality test fqe.
		/// </summary>
		public static bool flr (nt.ConstIterator* self, nt.ConstIterator* rIter)
		{
			byte differs = unchecked((byte)(!fqe(self, rIter) ? 1 : 0));
			return differs != 0;
		}

		public static void flt (oh* self)
		{
			// The oj-typed step runs before fqf.
			fmk((oj*)self);
			fqf(self);
		}

		public static void fmb (oj* self)
		{
			// Both arguments come from the same object at offset 52, fetched with selectors 2 and
			// 1; the one for 2 is passed first.
			cyi(det((ef*)((byte*)self + 52), 2), det((ef*)((byte*)self + 52), 1));
		}

		public static void fmc (oj* self)
		{
			// Same shape as fmb, one step higher: selector 3 goes first and selector 2 second.
			cyi(det((ef*)((byte*)self + 52), 3), det((ef*)((byte*)self + 52), 2));
		}

		public static void fmf (oj* self)
		{
			// Only the first argument comes from the offset-52 object, this time with selector 6;
			// the second is the constant 1.
			cyi(det((ef*)((byte*)self + 52), 6), 1);
		}

		public static void fmj (oj* self)
		{
		}

		public static void fmk (oj* self)
		{
			fqh(self);
		}

		public static void fmu (oj* self, Odb.IObjProp* pIObjProp)
		{
		}

		public static void fmw (oj* self)
		{
		}

		public static bool fmx (oj* self)
		{
			bool result = false;
			return result;
		}

		/// <summary>
		/// Sets up the coordinator at offset 8 and the path at offset 12, then clears the
		/// single-byte fields at offsets 49 and 140.
		/// </summary>
		public static void fnh (oj* self, IPersistCoordinator* pIPersistCoordinator, ushort* pwzPath)
		{
			djz((eg*)((byte*)self + 8), pIPersistCoordinator);
			dcm((an*)((byte*)self + 12), pwzPath);
			*(sbyte*)((byte*)self + 49) = 0;
			*(sbyte*)((byte*)self + 140) = 0;
		}

		/// <summary>
		/// The elements must be destroyed while the data pointer and count are still intact, so fql
		/// runs before fqk zeroes all three header words.
		/// </summary>
		public static void fnp (oa* self)
		{
			fql(self);
			fqk(self);
		}

		public static nv* fnq (oa* self, nv* rValue)
		{
			// Appends by inserting at the current end address from fqn, so the new element lands
			// at index count.
			nv* inserted = fqm(self, fqn(self), rValue);
			return inserted;
		}

		public static int fnr (oa* self)
		{
			int count = *(int*)((byte*)self + 8);
			return count;
		}

		/// <summary>
		/// Element addresses are data pointer plus index times 4, because every element is one
		/// 32-bit handle. nIndex is not compared with the count at offset 8, so callers must keep
		/// it in range.
		/// </summary>
		public static nv* fns (oa* self, int nIndex)
		{
			int address = *(int*)self + nIndex * 4;
			return (nv*)address;
		}

		public static ny* fnt (ok* self, ny* rValue)
		{
			ny* inserted = fqo(self, fqp(self), rValue);
			return inserted;
		}

		public static nv* fnu (nv* self)
		{
			*(int*)self = 0;
			return self;
		}

		/// <summary>
		/// The handle is stored before fqr runs, because fqr acts on the stored word and does
		/// nothing when it is zero; passing null therefore gives an empty holder with no call made.
		/// </summary>
		public static nv* fnu (nv* self, ContactIndividual* handle)
		{
			*(int*)self = (int)handle;
			fqr(self);
			return self;
		}

		public static nv* fnu (nv* self, nv* r)
		{
			*(int*)self = *(int*)r;
			fqr(self);
			return self;
		}

		public static void fnv (nv* self)
		{
			fqq(self);
		}

		/// <summary>
		/// Assignment order: fqq releases and zeroes the current handle, then the new one is stored
		/// and fqr is run on it.
		/// </summary>
		public static nv* fnw (nv* self, ContactIndividual* handle)
		{
			fqq(self);
			*(int*)self = (int)handle;
			fqr(self);
			nv* result = self;
			return result;
		}

		/// <summary>
		/// Reads the stored handle without making any call on it, so the holder's state is
		/// unchanged.
		/// </summary>
		public static ContactIndividual* fnx (nv* self)
		{
			int handle = *(int*)self;
			return (ContactIndividual*)handle;
		}

		public static nu* fny (nu* self)
		{
			*(int*)self = 0;
			return self;
		}

		/// <summary>
		/// Same pattern as the ContactIndividual holder: the handle is stored, then fqt acts on it
		/// only if it is nonzero.
		/// </summary>
		public static nu* fny (nu* self, ContactEvent* handle)
		{
			*(int*)self = (int)handle;
			fqt(self);
			return self;
		}

		public static void fnz (nu* self)
		{
			fqs(self);
		}

		/// <summary>
		/// The old handle is released and zeroed by fqs before the new one is stored and passed to
		/// fqt.
		/// </summary>
		public static nu* foa (nu* self, ContactEvent* handle)
		{
			fqs(self);
			*(int*)self = (int)handle;
			fqt(self);
			nu* result = self;
			return result;
		}

		public static nu* foa (nu* self, nu* r)
		{
			fqs(self);
			*(int*)self = *(int*)r;
			fqt(self);
			nu* result = self;
			return result;
		}

		public static ContactEvent* fob (nu* self)
		{
			int handle = *(int*)self;
			return (ContactEvent*)handle;
		}

		public static kr* foc (kr* self)
		{
			fqu((ol*)self);
			return self;
		}

		public static IXMLDOMDocument2* fod (kr* self)
		{
			int handle = *(int*)self;
			return (IXMLDOMDocument2*)handle;
		}

		public static void foe (ol* self)
		{
			fqv(self);
		}

		/// <summary>
		/// Empties the holder before handing out the address of its slot, so a callee that writes a
		/// new pointer through it does not overwrite a handle that is still held.
		/// </summary>
		public static IXMLDOMDocument2** fof (ol* self)
		{
			fqv(self);
			ol* result = self;
			return (IXMLDOMDocument2**)result;
		}

		public static nx* fog (nx* self)
		{
			fqw((om*)self);
			return self;
		}

		public static IXMLDOMElement* foh (nx* self)
		{
			int handle = *(int*)self;
			return (IXMLDOMElement*)handle;
		}

		public static void foi (om* self)
		{
			fqx(self);
		}

		public static IXMLDOMElement** foj (om* self)
		{
			fqx(self);
			om* result = self;
			return (IXMLDOMElement**)result;
		}

		public static nw* fok (nw* self)
		{
			fqz((oo*)self);
			return self;
		}

		/// <summary>
		/// fqy runs on the incoming handle before frb releases the current one, so when both
		/// holders share a handle the call on the incoming side comes first.
		/// </summary>
		public static nw* fol (nw* self, nw* r)
		{
			fqy(*(int*)r);
			frb((oo*)self, (IXMLDOMNode*)(*(int*)r));
			nw* result = self;
			return result;
		}

		public static IXMLDOMNode* fom (nw* self)
		{
			int handle = *(int*)self;
			return (IXMLDOMNode*)handle;
		}

		public static IXMLDOMNode* fon (nw* self)
		{
			int handle = *(int*)self;
			return (IXMLDOMNode*)handle;
		}

		public static void foo (oo* self)
		{
			fra(self);
		}

		public static IXMLDOMNode** fop (oo* self)
		{
			fra(self);
			oo* result = self;
			return (IXMLDOMNode**)result;
		}

		public static ny* foq (ny* self, CContact.ContactAppointment* handle)
		{
			*(int*)self = (int)handle;
			frd(self);
			return self;
		}

		public static void fos (ny* self)
		{
			frc(self);
		}

		public static CContact.ContactAppointment* fot (ny* self)
		{
			int handle = *(int*)self;
			return (CContact.ContactAppointment*)handle;
		}

		public static Prs.nz* fou (Prs.nz* self, Prs.nz* r)
		{
			*(int*)self = *(int*)r;
			return self;
		}

		public static Prs.nz* fou (Prs.nz* self, void* pBuf)
		{
			*(int*)self = (int)pBuf;
			return self;
		}

		/// <summary>
		/// Returns true when the two positions hold different addresses and false when they are
		/// equal; only the first word of each is compared.
		/// </summary>
		public static bool fox (Prs.nz* self, Prs.nz* r)
		{
			int differs;
			if (*(int*)self == *(int*)r) {
				differs = 0;
			} else {
				differs = 1;
			}
			byte result = unchecked((byte)differs);
			return result != 0;
		}

		/// <summary>
		/// The text object is filled from the range that starts at this position and ends at rEnd,
		/// both read as raw 32-bit addresses, and the same text object is returned.
		/// </summary>
		public static an* foy (Prs.nz* self, an* text, Prs.nz* rEnd)
		{
			fiv(text, *(int*)self, *(int*)rEnd);
			an* result = text;
			return result;
		}

		public static void foz (ob* self)
		{
			dci((an*)self);
		}

		public static WXINTERFACEMAPENTRY* fpf (oq* self)
		{
			WXINTERFACEMAPENTRY* entries = frh();
			return entries;
		}

		/// <summary>
		/// Picks one of two calls depending on whether fLock is zero, and returns 0 in both cases.
		/// </summary>
		public static int fph (oq* self, int fLock)
		{
			if (fLock != 0) {
				cvv();
			} else {
				cvw();
			}
			int result = 0;
			return result;
		}

		public static void fpk (ov* self)
		{
			frk((ox*)self);
		}

		/// <summary>
		/// Zeroes the three header words: the data pointer at 0, the word at 4 and the count at 8.
		/// </summary>
		public static void fpm (oc* self)
		{
			*(int*)self = 0;
			*(int*)((byte*)self + 4) = 0;
			*(int*)((byte*)self + 8) = 0;
		}

		/// <summary>
		/// Only the data pointer is reset here; the count at offset 8 is left as it was. Nothing is
		/// done when the pointer is already zero, so calling this twice is harmless.
		/// </summary>
		public static void fpn (oc* self)
		{
			if (*(int*)self != 0) {
				// Each element is cleaned up before the buffer is freed, because the elements live
				// inside that buffer.
				fsn((nu*)(*(int*)self), *(int*)((byte*)self + 8));
				fso((nu*)(*(int*)self));
				*(int*)self = 0;
			}
		}

		public static nu* fpo (oc* self, nu* it, nu* rValue)
		{
			nu* inserted = fpo(self, it, rValue, 1);
			return inserted;
		}

		public static nu* fpp (oc* self)
		{
			// Address one past the last element: with a data pointer P and 3 elements this is P +
			// 12.
			int address = *(int*)self + *(int*)((byte*)self + 8) * 4;
			return (nu*)address;
		}

		public static nq.Iterator* fps (nq* self, nq.Iterator* iter, np* rValue)
		{
			fpv(iter, fss(self, fsp(rValue)));
			nq.Iterator* result = iter;
			return result;
		}

		public static nq.Iterator* fpt (nq* self, nq.Iterator* iter, ushort** rKey)
		{
			fpv(iter, fst(self, rKey));
			nq.Iterator* result = iter;
			return result;
		}

		public static nq.Iterator* fpu (nq* self, nq.Iterator* iter)
		{
			fpv(iter, fsu(self));
			nq.Iterator* result = iter;
			return result;
		}

		public static nq.Iterator* fpv (nq.Iterator* self, nq.Iterator* rIter)
		{
			fle((nq.ConstIterator*)self, (nq.ConstIterator*)rIter);
			return self;
		}

		/// <summary>
		/// A node's value is stored 12 bytes into the node, after the link words and the bucket
		/// pointer at offset 8.
		/// </summary>
		public static np* fpw (nq.ConstIterator* self)
		{
			int address = *(int*)self + 12;
			return (np*)address;
		}

		public static nt.Iterator* fpz (nt* self, nt.Iterator* iter, ns* rValue)
		{
			fqc(iter, ftg(self, ftd(rValue)));
			nt.Iterator* result = iter;
			return result;
		}

		public static nt.Iterator* fqa (nt* self, nt.Iterator* iter, ushort** rKey)
		{
			fqc(iter, fth(self, rKey));
			nt.Iterator* result = iter;
			return result;
		}

		public static nt.Iterator* fqb (nt* self, nt.Iterator* iter)
		{
			fqc(iter, fti(self));
			nt.Iterator* result = iter;
			return result;
		}

		/// <summary>
		/// Points this iterator at the same node as rIter by reusing the constant-iterator copy.
		/// </summary>
		public static nt.Iterator* fqc (nt.Iterator* self, nt.Iterator* rIter)
		{
			flp((nt.ConstIterator*)self, (nt.ConstIterator*)rIter);
			return self;
		}

		public static ns* fqd (nt.ConstIterator* self)
		{
			int address = *(int*)self + 12;
			return (ns*)address;
		}

		public static bool fqe (nt.ConstIterator* self, nt.ConstIterator* rIter)
		{
			// Equality is a plain comparison of the stored node addresses, so two end iterators of
			// the same table compare equal.
			byte equal = unchecked((byte)(*(int*)self == *(int*)rIter ? 1 : 0));
			return equal != 0;
		}

		public static void fqk (oa* self)
		{
			*(int*)self = 0;
			*(int*)((byte*)self + 4) = 0;
			*(int*)((byte*)self + 8) = 0;
		}

		public static void fql (oa* self)
		{
			if (*(int*)self != 0) {
				ftr((nv*)(*(int*)self), *(int*)((byte*)self + 8));
				fts((nv*)(*(int*)self));
				*(int*)self = 0;
			}
		}

		public static nv* fqm (oa* self, nv* it, nv* rValue)
		{
			nv* inserted = fqm(self, it, rValue, 1);
			return inserted;
		}

		public static nv* fqn (oa* self)
		{
			int address = *(int*)self + *(int*)((byte*)self + 8) * 4;
			return (nv*)address;
		}

		public static ny* fqo (ok* self, ny* it, ny* rValue)
		{
			ny* inserted = fqo(self, it, rValue, 1);
			return inserted;
		}

		public static ny* fqp (ok* self)
		{
			int address = *(int*)self + *(int*)((byte*)self + 8) * 4;
			return (ny*)address;
		}

		/// <summary>
		/// When the stored handle is nonzero, fzw is called on it, and fzx follows only if that
		/// call returns 0. The word is zeroed either way, so a second call does nothing.
		/// </summary>
		public static void fqq (nv* self)
		{
			if (*(int*)self != 0) {
				if (fzw(*(int*)self) == 0u) {
					fzx(*(int*)self);
				}
				*(int*)self = 0;
			}
		}

		public static void fqr (nv* self)
		{
			if (*(int*)self != 0) {
				fzy(*(int*)self);
			}
		}

		public static void fqs (nu* self)
		{
			if (*(int*)self != 0) {
				if (fzz(*(int*)self) == 0u) {
					gaa(*(int*)self);
				}
				*(int*)self = 0;
			}
		}

		public static void fqt (nu* self)
		{
			if (*(int*)self != 0) {
				gab(*(int*)self);
			}
		}

		/// <summary>
		/// Starts the holder out with the empty value that fty produces, which is null.
		/// </summary>
		public static ol* fqu (ol* self)
		{
			*(int*)self = (int)fty();
			return self;
		}

		/// <summary>
		/// Does nothing while the holder is empty; otherwise it hands the pointer to ftx and resets
		/// the slot to empty so the pointer cannot be passed on twice.
		/// </summary>
		public static void fqv (ol* self)
		{
			if (!(*(int*)self == (int)fty())) {
				ftx(*(int*)self);
				*(int*)self = (int)fty();
			}
		}

		public static om* fqw (om* self)
		{
			*(int*)self = (int)fua();
			return self;
		}

		public static void fqx (om* self)
		{
			if (!(*(int*)self == (int)fua())) {
				ftz(*(int*)self);
				*(int*)self = (int)fua();
			}
		}

		public static oo* fqz (oo* self)
		{
			*(int*)self = (int)fuc();
			return self;
		}

		public static void fra (oo* self)
		{
			if (!(*(int*)self == (int)fuc())) {
				fub(*(int*)self);
				*(int*)self = (int)fuc();
			}
		}

		/// <summary>
		/// The old pointer is released by fra first; the new pointer is then stored as it is, with
		/// no call made on it.
		/// </summary>
		public static oo* frb (oo* self, IXMLDOMNode* handle)
		{
			fra(self);
			*(int*)self = (int)handle;
			oo* result = self;
			return result;
		}

		public static void frc (ny* self)
		{
			if (*(int*)self != 0) {
				if (gac(*(int*)self) == 0u) {
					gad(*(int*)self);
				}
				*(int*)self = 0;
			}
		}

		public static void frd (ny* self)
		{
			if (*(int*)self != 0) {
				gae(*(int*)self);
			}
		}

		/// <summary>
		/// Moves the position by n steps. Each forward step adds the amount fis gives for the
		/// current address, and each backward step subtracts the amount fit gives, so n = 2 applies
		/// fis twice. When n is 0 the position does not change.
		/// </summary>
		public static void fre (Prs.nz* self, int n)
		{
			if (n > 0) {
				while (n > 0) {
					*(int*)self = *(int*)self + fis(*(int*)self);
					n = n - 1;
				}
			} else {
				if (n < 0) {
					while (n < 0) {
						*(int*)self = *(int*)self - fit(0, *(int*)self);
						n = n + 1;
					}
				}
			}
		}

		public static void frg (oi* self)
		{
			dci((an*)self);
		}

		public static os* frj (ov* self)
		{
			int handle = *(int*)self;
			return (os*)handle;
		}

		public static void frk (ox* self)
		{
			fuf(self);
		}

		public static os.CContainedObject* frq (os* self)
		{
			// The contained object starts 8 bytes into the outer object, and its three methods
			// forward to the object-root helpers on that address.
			os.CContainedObject* contained = (os.CContainedObject*)((byte*)self + 8);
			return contained;
		}

		public static int frr (os.CContainedObject* self, _GUID* riid, void** ppvObj)
		{
			int hr = cwe((CWxComObjectRoot*)self, riid, ppvObj);
			return hr;
		}

		public static uint frs (os.CContainedObject* self)
		{
			uint refCount = cwf((CWxComObjectRoot*)self);
			return refCount;
		}

		public static uint frt (os.CContainedObject* self)
		{
			uint refCount = cwg((CWxComObjectRoot*)self);
			return refCount;
		}

		/// <summary>
		/// Stores the interface pointer first, because fuh reads it back from the holder's first
		/// word.
		/// </summary>
		public static ou* frv (ou* self, ot* pIFace)
		{
			*(int*)self = (int)pIFace;
			fuh(self);
			return self;
		}

		public static void frw (ou* self)
		{
			fui(self);
		}

		public static ot* frx (ou* self)
		{
			int handle = *(int*)self;
			return (ot*)handle;
		}

		/// <summary>
		/// Walks n consecutive 4-byte elements from p. The counter is tested before it is
		/// decremented, so n of 0 or less runs zero times. fuk is given flags 0, so each element is
		/// emptied but not deleted on its own; fso frees the whole block afterwards.
		/// </summary>
		public static void fsn (nu* p, int n)
		{
			for (; ; ) {
				int remaining = n;
				n = n - 1;
				if (remaining <= 0) {
					break;
				}
				nu* element = p;
				p = (nu*)((byte*)p + 4);
				fuk(element, 0u);
			}
		}

		public static void fso (nu* p)
		{
			dua((byte*)p);
		}

		/// <summary>
		/// The position is kept as an index because the growth call may change the data pointer, so
		/// the iterator is rebuilt from the index afterwards. For example, if the count at offset 8
		/// reads 3, inserting at index 1 with nRepeat 1 moves two elements from slots 1–2 to slots
		/// 2–3, fills slot 1, and sets the count to 4.
		/// </summary>
		public static nu* fpo (oc* self, nu* it, nu* rValue, int nRepeat)
		{
			int index = ((int)it - *(int*)self) >> 2;
			fun(self, fku(self) + nRepeat);
			it = (nu*)(*(int*)self + index * 4);
			memmove((void*)((byte*)it + nRepeat * 4), (void*)it, (uint)(int)((((int)fpp(self) - (int)it) >> 2) * 4));
			fum(it, rValue, nRepeat);
			*(int*)((byte*)self + 8) = fku(self) + nRepeat;
			int address = *(int*)self + index * 4;
			return (nu*)address;
		}

		/// <summary>
		/// The order is: remove every node, then run the steps on the node list at 24, the bucket
		/// array at 56 and the bucket list at 44.
		/// </summary>
		public static void fsr (nq* self)
		{
			fup(self);
			fuu((pe*)((byte*)self + 24));
			fvm((oz*)((byte*)self + 56));
			fve((oy*)((byte*)self + 44));
		}

		public static nq.CNode* fss (nq* self, nq.CNode* pNode)
		{
			nq.CBucket* bucket;
			nq.CNode* pos;
			uint bucketIndex;
			nq.CNode* end;
			// The key is taken from the value 12 bytes into the node, hashed, and reduced modulo
			// the bucket array's size to pick a slot.
			uint hash = fim((ah*)((byte*)self + 1), *(int*)fuq((od*)self, (np*)((byte*)pNode + 12)), 0u);
			bucketIndex = hash % (uint)fvn((oz*)((byte*)self + 56));
			bucket = (nq.CBucket*)(*(int*)fvo((oz*)((byte*)self + 56), (int)bucketIndex));
			// An empty slot gets a new bucket. The bucket records its table at offset 20 and its
			// slot index at offset 24, is linked into the bucket list at offset 44, and is then
			// stored in the slot.
			if (bucket == null) {
				bucket = fuo();
				*(int*)((byte*)bucket + 20) = (int)self;
				*(int*)((byte*)bucket + 24) = (int)bucketIndex;
				fvf((oy*)((byte*)self + 44), (nq.CBucket*)fxq((oy*)((byte*)self + 44)), bucket);
				*(int*)fvo((oz*)((byte*)self + 56), (int)bucketIndex) = (int)bucket;
			}
			*(int*)((byte*)pNode + 8) = (int)bucket;
			pos = fuw((pe*)((byte*)bucket + 8));
			end = fux((pe*)((byte*)bucket + 8));
			// The first loop skips nodes whose key differs from the new key, and the second skips
			// the run of equal keys. The node is therefore placed right after the existing nodes
			// with the same key, or at the bucket's end if there are none.
			while ((int)pos != (int)end && !fin((aj*)((byte*)self + 2), *(int*)fuq((od*)self, (np*)((byte*)pos + 12)), *(int*)fuq((od*)self, (np*)((byte*)pNode + 12)))) {
				pos = fva((pe.CNodeBase*)pos);
			}
			while ((int)pos != (int)end && fin((aj*)((byte*)self + 2), *(int*)fuq((od*)self, (np*)((byte*)pos + 12)), *(int*)fuq((od*)self, (np*)((byte*)pNode + 12)))) {
				pos = fva((pe.CNodeBase*)pos);
			}
			fuv((pe*)((byte*)bucket + 8), pos, pNode);
			*(int*)((byte*)self + 68) = *(int*)((byte*)self + 68) + 1;
			nq.CNode* result = pNode;
			return result;
		}

		/// <summary>
		/// Hashes the key the same way as insertion and returns the first node in its bucket whose
		/// key matches. An absent bucket or no match returns the end node from fsu.
		/// </summary>
		public static nq.CNode* fst (nq* self, ushort** rKey)
		{
			nq.CNode* pos;
			nq.CBucket* bucket;
			nq.CNode* end;
			uint bucketIndex;
			uint hash = fim((ah*)((byte*)self + 1), *(int*)rKey, 0u);
			bucketIndex = hash % (uint)fvn((oz*)((byte*)self + 56));
			bucket = (nq.CBucket*)(*(int*)ktp((oz*)((byte*)self + 56), (int)bucketIndex));
			if (bucket != null) {
				pos = fuw((pe*)((byte*)bucket + 8));
				end = fux((pe*)((byte*)bucket + 8));
				while ((int)pos != (int)end) {
					if (fin((aj*)((byte*)self + 2), *(int*)fuq((od*)self, (np*)((byte*)pos + 12)), *(int*)rKey)) {
						return pos;
					}
					pos = fva((pe.CNodeBase*)pos);
				}
			}
			return fsu(self);
		}

		/// <summary>
		/// The end position is the end of the node list held 8 bytes into the bucket list's end
		/// node, so it is the same for every bucket.
		/// </summary>
		public static nq.CNode* fsu (nq* self)
		{
			nq.CNode* end = kto((pe*)((byte*)fvg((oy*)((byte*)self + 44)) + 8));
			return end;
		}

		public static nq.CNodeBase* fsv (nq.CNodeBase* self)
		{
			fuy((pe.CNodeBase*)self);
			return self;
		}

		public static void fsw (nq.CNodeBase* self)
		{
			fuz((pe.CNodeBase*)self);
		}

		public static oz* ftb (oz* self)
		{
			fvj(self);
			return self;
		}

		public static void ftc (oz* self)
		{
			fvk(self);
		}

		public static nq.Iterator* fpv (nq.Iterator* self, nq.CNode* pNode)
		{
			fle((nq.ConstIterator*)self, pNode);
			return self;
		}

		public static void ftf (nt* self)
		{
			fvq(self);
			fvv((pf*)((byte*)self + 24));
			fwn((pd*)((byte*)self + 56));
			fwf((pa*)((byte*)self + 44));
		}

		/// <summary>
		/// Mirrors fss for the nt table: same hash, modulo, bucket creation, offsets and grouping
		/// of equal keys. The one difference is that the new bucket is placed at the node address
		/// read directly from offset 48 of the bucket list.
		/// </summary>
		public static nt.CNode* ftg (nt* self, nt.CNode* pNode)
		{
			nt.CBucket* bucket;
			nt.CNode* pos;
			uint bucketIndex;
			nt.CNode* end;
			uint hash = fim((ah*)((byte*)self + 1), *(int*)fvr((of*)self, (ns*)((byte*)pNode + 12)), 0u);
			bucketIndex = hash % (uint)fwo((pd*)((byte*)self + 56));
			bucket = (nt.CBucket*)(*(int*)fwp((pd*)((byte*)self + 56), (int)bucketIndex));
			if (bucket == null) {
				bucket = fvp();
				*(int*)((byte*)bucket + 20) = (int)self;
				*(int*)((byte*)bucket + 24) = (int)bucketIndex;
				fwg((pa*)((byte*)self + 44), (nt.CBucket*)(*(int*)((byte*)self + 48)), bucket);
				*(int*)fwp((pd*)((byte*)self + 56), (int)bucketIndex) = (int)bucket;
			}
			*(int*)((byte*)pNode + 8) = (int)bucket;
			pos = fvx((pf*)((byte*)bucket + 8));
			end = fvy((pf*)((byte*)bucket + 8));
			while ((int)pos != (int)end && !fin((aj*)((byte*)self + 2), *(int*)fvr((of*)self, (ns*)((byte*)pos + 12)), *(int*)fvr((of*)self, (ns*)((byte*)pNode + 12)))) {
				pos = fwb((pf.CNodeBase*)pos);
			}
			while ((int)pos != (int)end && fin((aj*)((byte*)self + 2), *(int*)fvr((of*)self, (ns*)((byte*)pos + 12)), *(int*)fvr((of*)self, (ns*)((byte*)pNode + 12)))) {
				pos = fwb((pf.CNodeBase*)pos);
			}
			fvw((pf*)((byte*)bucket + 8), pos, pNode);
			*(int*)((byte*)self + 68) = *(int*)((byte*)self + 68) + 1;
			nt.CNode* result = pNode;
			return result;
		}

		/// <summary>
		/// Lookup counterpart of fth's insert. A missing bucket or a key that matches no node
		/// yields the end node from fti.
		/// </summary>
		public static nt.CNode* fth (nt* self, ushort** rKey)
		{
			nt.CNode* pos;
			nt.CBucket* bucket;
			nt.CNode* end;
			uint bucketIndex;
			uint hash = fim((ah*)((byte*)self + 1), *(int*)rKey, 0u);
			bucketIndex = hash % (uint)fwo((pd*)((byte*)self + 56));
			bucket = (nt.CBucket*)(*(int*)ktr((pd*)((byte*)self + 56), (int)bucketIndex));
			if (bucket != null) {
				pos = fvx((pf*)((byte*)bucket + 8));
				end = fvy((pf*)((byte*)bucket + 8));
				while ((int)pos != (int)end) {
					if (fin((aj*)((byte*)self + 2), *(int*)fvr((of*)self, (ns*)((byte*)pos + 12)), *(int*)rKey)) {
						return pos;
					}
					pos = fwb((pf.CNodeBase*)pos);
				}
			}
			return fti(self);
		}

		public static nt.CNode* fti (nt* self)
		{
			nt.CNode* end = ktq((pf*)((byte*)fwh((pa*)((byte*)self + 44)) + 8));
			return end;
		}

		public static nt.CNodeBase* ftj (nt.CNodeBase* self)
		{
			fvz((pf.CNodeBase*)self);
			return self;
		}

		public static void ftk (nt.CNodeBase* self)
		{
			fwa((pf.CNodeBase*)self);
		}

		public static pd* ftp (pd* self)
		{
			fwk(self);
			return self;
		}

		public static void ftq (pd* self)
		{
			fwl(self);
		}

		public static nt.Iterator* fqc (nt.Iterator* self, nt.CNode* pNode)
		{
			flp((nt.ConstIterator*)self, pNode);
			return self;
		}

		/// <summary>
		/// Same walk as fsn, for the nv element type: ful with flags 0 empties each element without
		/// deleting it, and fts then frees the block.
		/// </summary>
		public static void ftr (nv* p, int n)
		{
			for (; ; ) {
				int remaining = n;
				n = n - 1;
				if (remaining <= 0) {
					break;
				}
				nv* element = p;
				p = (nv*)((byte*)p + 4);
				ful(element, 0u);
			}
		}

		public static void fts (nv* p)
		{
			dua((byte*)p);
		}

		public static oa* ftt (oa* self)
		{
			fqk(self);
			return self;
		}

		public static void ftu (oa* self)
		{
			fql(self);
		}

		/// <summary>
		/// Same insert algorithm as the nu array: keep the index, grow, rebuild the iterator,
		/// memmove the tail up nRepeat slots, fill the gap, then add nRepeat to the count at offset
		/// 8.
		/// </summary>
		public static nv* fqm (oa* self, nv* it, nv* rValue, int nRepeat)
		{
			int index = ((int)it - *(int*)self) >> 2;
			fwr(self, fnr(self) + nRepeat);
			it = (nv*)(*(int*)self + index * 4);
			memmove((void*)((byte*)it + nRepeat * 4), (void*)it, (uint)(int)((((int)fqn(self) - (int)it) >> 2) * 4));
			fwq(it, rValue, nRepeat);
			*(int*)((byte*)self + 8) = fnr(self) + nRepeat;
			int address = *(int*)self + index * 4;
			return (nv*)address;
		}

		public static ok* ftv (ok* self)
		{
			fwu(self);
			return self;
		}

		public static void ftw (ok* self)
		{
			fwv(self);
		}

		/// <summary>
		/// Same insert algorithm for the ny array; the element count comes from fww here instead of
		/// fnr.
		/// </summary>
		public static ny* fqo (ok* self, ny* it, ny* rValue, int nRepeat)
		{
			int index = ((int)it - *(int*)self) >> 2;
			fwt(self, fww(self) + nRepeat);
			it = (ny*)(*(int*)self + index * 4);
			memmove((void*)((byte*)it + nRepeat * 4), (void*)it, (uint)(int)((((int)fqp(self) - (int)it) >> 2) * 4));
			fws(it, rValue, nRepeat);
			*(int*)((byte*)self + 8) = fww(self) + nRepeat;
			int address = *(int*)self + index * 4;
			return (ny*)address;
		}

		/// <summary>
		/// The empty value for this holder type is null, which is what fqu stores and what fqv
		/// compares against.
		/// </summary>
		public static IXMLDOMDocument2* fty ()
		{
			IXMLDOMDocument2* empty = null;
			return empty;
		}

		public static IXMLDOMElement* fua ()
		{
			IXMLDOMElement* empty = null;
			return empty;
		}

		public static IXMLDOMNode* fuc ()
		{
			IXMLDOMNode* empty = null;
			return empty;
		}

		public static void fud (ov* self)
		{
			fwz(*(int*)self);
		}

		/// <summary>
		/// Copies the pointer from the location given without making any call on it, unlike frv,
		/// which calls fuh after storing.
		/// </summary>
		public static ox* fue (ox* self, os** handle)
		{
			*(int*)self = *(int*)handle;
			return self;
		}

		public static void fuf (ox* self)
		{
			if (!(*(int*)self == (int)fxb())) {
				fxa(*(int*)self);
				*(int*)self = (int)fxb();
			}
		}

		public static void fuh (ou* self)
		{
			fxc(*(int*)self);
		}

		public static void fuj (ow* self)
		{
			dci((an*)self);
		}

		/// <summary>
		/// Bit 0 of flags decides whether the element's own memory is also deleted after it has
		/// been emptied. Callers that free a whole array pass 0.
		/// </summary>
		public static void* fuk (nu* self, uint flags)
		{
			fnz(self);
			if ((flags & 1u) != 0u) {
				delete((void*)self);
			}
			nu* result = self;
			return (void*)result;
		}

		public static void* ful (nv* self, uint flags)
		{
			fnv(self);
			if ((flags & 1u) != 0u) {
				delete((void*)self);
			}
			nv* result = self;
			return (void*)result;
		}

		/// <summary>
		/// Repeats until the first node equals the end node, so an empty table returns at once.
		/// Each pass hands the first node to fxf and passes the result to fxe.
		/// </summary>
		public static void fup (nq* self)
		{
			for (; ; ) {
				nq.CNode* first = fxg(self);
				if ((int)first == (int)fsu(self)) {
					break;
				}
				fxe(fxf(self, first));
			}
		}

		public static ushort** fuq (od* self, np* tValue)
		{
			ushort** key = fxh(tValue);
			return key;
		}

		public static nq.CNode* fut (pe* self, nq.CNode* pNode)
		{
			pe.CNodeBase* inserted = fxk(self, fxm(self), (pe.CNodeBase*)pNode);
			return (nq.CNode*)inserted;
		}

		public static nq.CNode* fuu (pe* self)
		{
			pe.CNodeBase* removed = fxl(self, fxm(self));
			return (nq.CNode*)removed;
		}

		/// <summary>
		/// Links pNode into the list in front of pPos and returns the result as a node of the
		/// table's type.
		/// </summary>
		public static nq.CNode* fuv (pe* self, nq.CNode* pPos, nq.CNode* pNode)
		{
			pe.CNodeBase* inserted = fxk(self, (pe.CNodeBase*)pPos, (pe.CNodeBase*)pNode);
			return (nq.CNode*)inserted;
		}

		public static nq.CNode* fuw (pe* self)
		{
			pe.CNodeBase* first = fxm(self);
			return (nq.CNode*)first;
		}

		public static nq.CNode* kto (pe* self)
		{
			pe.CNodeBase* end = kts(self);
			return (nq.CNode*)end;
		}

		public static nq.CNode* fux (pe* self)
		{
			pe.CNodeBase* end = fxn(self);
			return (nq.CNode*)end;
		}

		public static pe.CNodeBase* fuy (pe.CNodeBase* self)
		{
			return self;
		}

		public static void fuz (pe.CNodeBase* self)
		{
		}

		/// <summary>
		/// Following a node means reading the next-node address stored 4 bytes into it.
		/// </summary>
		public static nq.CNode* fva (pe.CNodeBase* self)
		{
			int next = *(int*)((byte*)self + 4);
			return (nq.CNode*)next;
		}

		/// <summary>
		/// An empty list is a sentinel whose two link words point back at itself and whose count at
		/// offset 8 is 0.
		/// </summary>
		public static void fvb (oy* self)
		{
			*(int*)((byte*)self + 4) = (int)self;
			*(int*)self = (int)self;
			*(int*)((byte*)self + 8) = 0;
		}

		public static void fvc (oy* self)
		{
		}

		public static nq.CBucket* fvd (oy* self, nq.CBucket* pNode)
		{
			oy.CNodeBase* inserted = fxo(self, fxq(self), (oy.CNodeBase*)pNode);
			return (nq.CBucket*)inserted;
		}

		public static nq.CBucket* fve (oy* self)
		{
			oy.CNodeBase* removed = fxp(self, fxq(self));
			return (nq.CBucket*)removed;
		}

		public static nq.CBucket* fvf (oy* self, nq.CBucket* pPos, nq.CBucket* pNode)
		{
			oy.CNodeBase* inserted = fxo(self, (oy.CNodeBase*)pPos, (oy.CNodeBase*)pNode);
			return (nq.CBucket*)inserted;
		}

		public static nq.CBucket* fvg (oy* self)
		{
			int end = (int)fxr(self);
			return (nq.CBucket*)end;
		}

		public static oy.CNodeBase* fvh (oy.CNodeBase* self)
		{
			return self;
		}

		public static void fvi (oy.CNodeBase* self)
		{
		}

		public static void fvj (oz* self)
		{
			*(int*)self = 0;
			*(int*)((byte*)self + 4) = 0;
			*(int*)((byte*)self + 8) = 0;
		}

		/// <summary>
		/// Frees the bucket array in the same way as fpn: only when the data pointer is set, using
		/// the count at offset 8, and then it zeroes the pointer.
		/// </summary>
		public static void fvk (oz* self)
		{
			if (*(int*)self != 0) {
				fxs(*(int*)self, *(int*)((byte*)self + 8));
				fxt(*(int*)self);
				*(int*)self = 0;
			}
		}

		/// <summary>
		/// Clears the array with fvm first, then has fxu place nLength copies of rValue starting at
		/// the position fxv returns.
		/// </summary>
		public static oz* fvl (oz* self, int nLength, nq.CBucket** rValue)
		{
			fvm(self);
			fxu(self, fxv(self), rValue, nLength);
			oz* result = self;
			return result;
		}

	}
}
