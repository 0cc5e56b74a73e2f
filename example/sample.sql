-- Sample data for the example host and the tests: one store, an original bill A125 and a return R7.
INSERT INTO client VALUES ('Fennoren Retail');

INSERT INTO stores VALUES (1, 'ALTALIN', '12 Market Road', 'Near Bus Stand', '', 5, 'Chennai', '600001',
    '044-2345678', '33AB1234,33AB9999', '');

-- Module 2: 88 cuts the paper (ESC i), 91 enables the cash drawer, 92 is its code, 154 puts it after the terms.
INSERT INTO store_options VALUES (1, 2, 88, '1'), (1, 2, 91, '1'), (1, 2, 92, '27,112,0,25,250'), (1, 2, 154, '0');

INSERT INTO store_print_texts VALUES
    (1, 'ItemHeader', '** Festival offer **'),
    (1, 'ItemFooter', 'Prices include VAT'),
    (1, 'SignatureText', 'For ALTALIN'),
    (1, 'SignatureAlignment', '1'),
    (1, 'FooterMessage1', 'Thank you for shopping'),
    (1, 'FooterMessage2', 'No exchange without bill'),
    (1, 'FooterMessage3', 'Visit again');

INSERT INTO bill_headers VALUES
    (1, 'A', 125, '2026-12-01', 1, '10:42', 'C0001', 7, 'Ravi Kumar', '4 Lake View', 'Anna Nagar', '', 'Gift wrap',
        420.50, 38.20, 500.00, 79.50),
    (1, 'R', 7, '2026-12-02', 2, '16:05', 'C0001', 0, 'Ravi Kumar', '', '', '', NULL,
        -80.00, -7.30, 0.00, 0.00);

INSERT INTO bill_lines VALUES
    (1, 'A', 125, '2026-12-01', 1, 'Cotton Shirt', 120.00, 2, 225.00, 0, 15.00, 15.00, NULL, 'XL', 'V', 5.00),
    (1, 'A', 125, '2026-12-01', 2, 'Face Cream', 85.50, 1, 85.50, 0, 0, 0, '2027-06-30', '', 'W', 12.50),
    (1, 'A', 125, '2026-12-01', 3, 'Socks', 40.00, 3, 110.00, 10.00, 0, 0, NULL, 'M', 'V', 5.00),
    (1, 'R', 7, '2026-12-02', 1, 'Cotton Shirt', 120.00, -1, -120.00, 0, 0, 0, NULL, 'XL', 'V', 5.00),
    (1, 'R', 7, '2026-12-02', 2, 'Socks', 40.00, 1, 40.00, 0, 0, 0, NULL, 'M', 'V', 5.00);
