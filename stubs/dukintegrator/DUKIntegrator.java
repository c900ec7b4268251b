// Stand-in for the tax authority's declaration validator DUKIntegrator.jar, as ixvebex runs it:
//   java -jar DUKIntegrator.jar -v TIP DECL.xml RESULT.txt               (bgt_verificare)
//   java -jar DUKIntegrator.jar -p TIP DECL.xml|.pdf RESULT.txt 0 0 OUT.pdf   (bgt_semnare, dukintegrator)
// A type is known when its library lies in lib/ beside this jar (TIPValidator.jar for -v, TIPPdf.jar
// for -p, as updatedocs fetches them). The declaration must be well-formed XML whose root namespace
// names that type (mfp:anaf:dgti:TIP:declaratie:vN, read by analyse_xml the same way); a form part
// named otherwise than its type is mapped by config/tipuri.properties beside this jar (the program
// names declaratie_unica D112, as the type here is given), without which nothing is checked. -v writes "ok"
// or the errors to RESULT.txt; -p writes OUT.pdf (a page listing the declaration's fields, with the
// XML attached as an embedded file, where extract_xml finds it) or the errors to RESULT.txt.
import java.io.*;
import java.nio.charset.StandardCharsets;
import java.nio.file.*;
import java.util.*;
import java.util.zip.*;
import javax.xml.parsers.DocumentBuilderFactory;
import org.w3c.dom.*;

public class DUKIntegrator {
    public static void main(String[] a) throws Exception {
        if (a.length < 4 || !(a[0].equals("-v") || a[0].equals("-p")) || (a[0].equals("-p") && a.length < 7)) {
            System.err.println("DUKIntegrator -v TIP FISIER.xml REZULTAT.txt | -p TIP FISIER REZULTAT.txt 0 0 FISIER.pdf");
            System.exit(2);
        }
        boolean pdf = a[0].equals("-p");
        String tip = a[1].toUpperCase();
        Path in = Paths.get(a[2].replace('\\', '/')), rez = Paths.get(a[3].replace('\\', '/'));
        String err;
        byte[] xml = null;
        Path dir = Paths.get(DUKIntegrator.class.getProtectionDomain().getCodeSource().getLocation().toURI()).getParent();
        Path lib = dir.resolve("lib").resolve(tip + (pdf ? "Pdf.jar" : "Validator.jar"));
        Path cfg = dir.resolve("config").resolve("tipuri.properties");
        Element root = null;
        if (!Files.exists(cfg)) {
            err = "Configuratia lipseste: config/tipuri.properties";
        } else if (!Files.exists(lib)) {
            err = "Tip de declaratie necunoscut: " + tip;
        } else {
            try {
                xml = Files.readAllBytes(in);
                if (in.toString().toLowerCase().endsWith(".pdf")) xml = attached(xml);
                DocumentBuilderFactory f = DocumentBuilderFactory.newInstance();
                f.setNamespaceAware(true);
                javax.xml.parsers.DocumentBuilder db = f.newDocumentBuilder();
                db.setErrorHandler(null);
                root = db.parse(new ByteArrayInputStream(xml)).getDocumentElement();
                String ns = root.getNamespaceURI() == null ? "" : root.getNamespaceURI();
                String[] p = ns.split(":");
                String t = p.length < 6 || !p[0].equalsIgnoreCase("mfp") ? null : tipul(cfg, p[3]);
                if (t == null) err = "Declaratia nu are spatiul de nume al unui formular: " + ns;
                else if (!t.equals(tip)) err = "Declaratia este de tip " + t + ", nu " + tip;
                else err = "";
            } catch (Exception ex) {
                err = "Eroare XML: " + ex.getMessage();
            }
        }
        if (!pdf) {
            Files.write(rez, (err.isEmpty() ? "ok" : err).getBytes(StandardCharsets.UTF_8));
        } else if (!err.isEmpty()) {
            Files.write(rez, err.getBytes(StandardCharsets.UTF_8));
        } else {
            String name = in.getFileName().toString();
            name = name.substring(0, name.lastIndexOf('.') < 0 ? name.length() : name.lastIndexOf('.')) + ".xml";
            Path out = Paths.get(a[6].replace('\\', '/')), tmp = out.resolveSibling(out.getFileName() + ".tmp");
            Files.write(tmp, page(tip, root, name, xml));
            // The caller polls for the file, so it appears only when complete.
            Files.move(tmp, out, StandardCopyOption.REPLACE_EXISTING);
        }
        System.out.println(err.isEmpty() ? "ok" : err);
        System.exit(err.isEmpty() ? 0 : 1);
    }

    // The type of a namespace's form part, as the program names it: the configuration's name for
    // it, else the part itself.
    static String tipul(Path cfg, String parte) throws IOException {
        Properties c = new Properties();
        try (Reader r = Files.newBufferedReader(cfg, StandardCharsets.UTF_8)) {
            c.load(r);
        }
        return c.getProperty(parte.toLowerCase(), parte).toUpperCase();
    }

    // The XML attached to a PDF: the first stream (inflated when compressed) that holds a document
    // in a form's namespace.
    static byte[] attached(byte[] pdf) throws Exception {
        String s = new String(pdf, StandardCharsets.ISO_8859_1);
        int i = 0;
        while ((i = s.indexOf("stream", i)) >= 0) {
            int b = i + 6;
            if (s.startsWith("\r\n", b)) b += 2; else if (s.startsWith("\n", b)) b += 1; else { i = b; continue; }
            int e = s.indexOf("endstream", b);
            if (e < 0) break;
            byte[] d = Arrays.copyOfRange(pdf, b, e);
            try {
                Inflater inf = new Inflater();
                inf.setInput(d);
                ByteArrayOutputStream o = new ByteArrayOutputStream();
                byte[] buf = new byte[8192];
                while (!inf.finished()) { int n = inf.inflate(buf); if (n == 0 && (inf.needsInput() || inf.needsDictionary())) break; o.write(buf, 0, n); }
                if (inf.finished()) d = o.toByteArray();
            } catch (DataFormatException ex) {
            }
            String t = new String(d, StandardCharsets.UTF_8).trim();
            if (t.startsWith("<") && t.contains("mfp:anaf:dgti:")) return d;
            i = e + 9;
        }
        throw new Exception("PDF-ul nu contine declaratia XML");
    }

    static String esc(String s) {
        StringBuilder b = new StringBuilder();
        for (char c : s.toCharArray()) {
            if (c == '(' || c == ')' || c == '\\') b.append('\\').append(c);
            else if (c >= 32 && c < 256) b.append(c);
            else b.append(c == '\u0219' || c == '\u015f' ? 's' : c == '\u021b' || c == '\u0163' ? 't' : c == '\u0218' || c == '\u015e' ? 'S' : c == '\u021a' || c == '\u0162' ? 'T' : c == '\u0103' ? 'a' : c == '\u0102' ? 'A' : '?');
        }
        return b.toString();
    }

    // One A4 page with the type and the root's attributes (the declaration's header), and the XML
    // as the embedded file NAME.
    static byte[] page(String tip, Element root, String name, byte[] xml) throws Exception {
        StringBuilder c = new StringBuilder("BT /F1 14 Tf 50 790 Td (" + esc("Declaratia " + tip + " - validata") + ") Tj /F1 10 Tf 0 -16 Td 14 TL\n");
        NamedNodeMap at = root.getAttributes();
        int n = 0;
        for (int k = 0; k < at.getLength() && n < 45; k++) {
            Node x = at.item(k);
            if (x.getNodeName().startsWith("xmlns")) continue;
            c.append("T* (").append(esc(x.getNodeName() + ": " + x.getNodeValue())).append(") Tj\n");
            n++;
        }
        c.append("T* (").append(esc("Elemente: " + root.getElementsByTagName("*").getLength())).append(") Tj\nET\n");
        byte[] cs = c.toString().getBytes(StandardCharsets.ISO_8859_1);
        List<byte[]> obj = new ArrayList<>();
        String fn = "(" + esc(name) + ")";
        obj.add(("<< /Type /Catalog /Pages 2 0 R /Names << /EmbeddedFiles << /Names [" + fn + " 6 0 R] >> >> >>").getBytes(StandardCharsets.ISO_8859_1));
        obj.add("<< /Type /Pages /Kids [3 0 R] /Count 1 >>".getBytes(StandardCharsets.ISO_8859_1));
        obj.add("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 595 842] /Resources << /Font << /F1 4 0 R >> >> /Contents 5 0 R >>".getBytes(StandardCharsets.ISO_8859_1));
        obj.add("<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica /Encoding /WinAnsiEncoding >>".getBytes(StandardCharsets.ISO_8859_1));
        obj.add(stream("", cs));
        obj.add(("<< /Type /Filespec /F " + fn + " /UF " + fn + " /EF << /F 7 0 R /UF 7 0 R >> >>").getBytes(StandardCharsets.ISO_8859_1));
        obj.add(stream("/Type /EmbeddedFile /Subtype /text#2Fxml ", xml));
        ByteArrayOutputStream o = new ByteArrayOutputStream();
        o.write("%PDF-1.7\n%\u00e2\u00e3\u00cf\u00d3\n".getBytes(StandardCharsets.ISO_8859_1));
        long[] off = new long[obj.size()];
        for (int k = 0; k < obj.size(); k++) {
            off[k] = o.size();
            o.write(((k + 1) + " 0 obj\n").getBytes(StandardCharsets.ISO_8859_1));
            o.write(obj.get(k));
            o.write("\nendobj\n".getBytes(StandardCharsets.ISO_8859_1));
        }
        long x = o.size();
        StringBuilder t = new StringBuilder("xref\n0 " + (obj.size() + 1) + "\n0000000000 65535 f \n");
        for (long f : off) t.append(String.format("%010d 00000 n \n", f));
        t.append("trailer\n<< /Size " + (obj.size() + 1) + " /Root 1 0 R >>\nstartxref\n" + x + "\n%%EOF\n");
        o.write(t.toString().getBytes(StandardCharsets.ISO_8859_1));
        return o.toByteArray();
    }

    static byte[] stream(String dict, byte[] d) throws IOException {
        ByteArrayOutputStream o = new ByteArrayOutputStream();
        o.write(("<< " + dict + "/Length " + d.length + " >>\nstream\n").getBytes(StandardCharsets.ISO_8859_1));
        o.write(d);
        o.write("\nendstream".getBytes(StandardCharsets.ISO_8859_1));
        return o.toByteArray();
    }
}
